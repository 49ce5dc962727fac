' Builds a one-contact snapshot report whose detail section shows label and text-box pairs for the
' contact and company, followed by four subreport slots. The text boxes with a DataField are
' filled from the main data source. ReportStart turns Scope into row-filter text for activities
' and meetings. Detail1_Format then formats both addresses and runs four stored procedures through
' the shared DAL instance d. It filters each resulting DataView and attaches a subreport only when
' rows remain. Because Detail1_Format reads the filter fields, ReportStart has to finish before
' it.
Imports GrapeCity.ActiveReports.Document.Section
Imports WJFramework
Imports GALTEVIO.Data

Namespace Reports.StandardReports
''' <summary>
''' A one-record contact report with four subreports: opportunities, projects, activities and
''' meetings. The caller sets the public fields before the report runs.
''' </summary>
Public Class rptContactSnapshot
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public ContactUserKey As Long
    ''' <summary>
    ''' When this is False, Detail1_Format skips the activity block entirely, so FolderKeys is never
    ''' read.
    ''' </summary>
    Public ViewOtherActivitiesRight As Boolean = False
    Public UseActivityFolders As Boolean = False
    ''' <summary>
    ''' This is a comma-separated list of folder keys, inserted as-is into an IN (...) filter.
    ''' </summary>
    Public FolderKeys As String
    ''' <summary>
    ''' UserKey is the viewing user. It decides which private activities appear and is passed to the
    ''' project query.
    ''' </summary>
    Public UserKey As Long
    ''' <summary>
    ''' Scope values: 0 is complete, 1 is the past month, 2 is the past year, 3 is the future.
    ''' </summary>
    Public Scope As Byte

    ''' <summary>
    ''' Each query made through d is followed by a d.Populated check before dv is read, and its
    ''' parameter list is reset first.
    ''' </summary>
    Private d As New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' dv is reassigned by every ExecuteDataView call. A subreport that was already given the
    ''' previous view keeps its own reference, so the later reassignment does not change that
    ''' subreport's data.
    ''' </summary>
    Private dv As DataView

    ''' <summary>
    ''' Both filters are built once in ReportStart and applied in Detail1_Format.
    ''' </summary>
    Private ActivityFilter As String = ""
    ''' <summary>
    ''' MeetingFilter is used whole as a RowFilter, so an empty value keeps every row.
    ''' ActivityFilter is instead a prefix that Detail1_Format extends with folder and privacy
    ''' conditions.
    ''' </summary>
    Private MeetingFilter As String = ""

#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' InitializeComponent runs before loadLanguage so that the controls named as keys in the
    ''' language table already exist when the table is passed in.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are control names. Each entry holds a string key, default text and per-language
        ' text. TextBox3 reuses key 34033 with the CompanyName text.
        loadLanguage("{'MainPhone':{'FR':'MainPhone (En)','stringKey':34017,'text':'MainPhone','ES':'MainPhone','DE':'MainPhone'},'txtHobbies':{'FR':'Loisirs','stringKey':34018,'text':'Hobbies','ES':'Pasatiempos','DE':'Hobbys'},'txtAnniversary':{'FR':'Anniversaire','stringKey':34019,'text':'Anniversary','ES':'Aniversario','DE':'Jahrestag'},'txtDepartment':{'FR':'Département','stringKey':34020,'text':'Department','ES':'Departamento','DE':'Abteilung'},'txtEmail':{'FR':'email','stringKey':34021,'text':'Email','ES':'Correo electrónico','DE':'E-Mail'},'S_35857':{'text':'Contact Snapshot','DE':'Kontakt-Snapshot','stringKey':35857,'ES':'Instantánea de contacto','FR':'Contact Instantané'},'txtTitle':{'FR':'Titre','stringKey':34022,'text':'Title','ES':'Título','DE':'Titel'},'txtUserRole':{'FR':'UserRole (userRole)','stringKey':34023,'text':'UserRole','ES':'UserRole','DE':'Userrole'},'txtAccountManager':{'FR':'AccountManager (en anglais)','stringKey':34024,'text':'AccountManager','ES':'AccountManager','DE':'AccountManager'},'txtCell':{'FR':'Cellule','stringKey':34025,'text':'Cell','ES':'celda','DE':'Zelle'},'txtAssistant':{'FR':'Assistant','stringKey':34026,'text':'Assistant','ES':'Asistente','DE':'Assistent'},'TextBox1':{'FR':'RapportsTo','stringKey':34027,'text':'ReportsTo','ES':'InformesA','DE':'ReportsTo'},'txtChildren':{'FR':'Enfants','stringKey':34028,'text':'Children','ES':'Niños','DE':'Kinder'},'txtContactOwner':{'FR':'ContactOwner (en)','stringKey':34029,'text':'ContactOwner','ES':'ContactOwner','DE':'ContactOwner'},'txtPersonalWork':{'FR':'Travail personnel','stringKey':34030,'text':'PersonalWork','ES':'PersonalWork','DE':'PersonalWork'},'txtBusinessAddress':{'FR':'BusinessAddress (businessAddress)','stringKey':34031,'text':'BusinessAddress','ES':'BusinessAddress','DE':'BusinessAddress'},'txtWWPCurrentLevel':{'FR':'WWPCurrentLevel (WWPCurrentLevel)','stringKey':34032,'text':'WWPCurrentLevel','ES':'WWPCurrentLevel','DE':'WWPCurrentLevel'},'txtCompanyName':{'FR':'Companyname','stringKey':34033,'text':'CompanyName','ES':'Companyname','DE':'Companyname'},'txtAssistantEmail':{'FR':'AssistantEmail','stringKey':34034,'text':'AssistantEmail','ES':'AssistantEmail','DE':'AssistantEmail'},'txtBirthday':{'FR':'Anniversaire','stringKey':34035,'text':'Birthday','ES':'Cumpleaños','DE':'Geburtstag'},'txtContactName':{'FR':'Contactname','stringKey':34036,'text':'ContactName','ES':'Contactname','DE':'Contactname'},'txtWebsite':{'FR':'site internet','stringKey':34037,'text':'Website','ES':'Sitio web','DE':'Website'},'TextBox3':{'FR':'Companyname','stringKey':34033,'text':'CompanyName','ES':'Companyname','DE':'Companyname'},'txtSpouseName':{'FR':'Nom du conjoint','stringKey':34038,'text':'SpouseName','ES':'SpouseName','DE':'SpouseName'},'txtAssistantPhone':{'FR':'AssistantPhone','stringKey':34039,'text':'AssistantPhone','ES':'AssistantPhone','DE':'AssistantPhone'}}")
    End Sub

    ''' <summary>
    ''' The class releases nothing of its own here, and all disposal is left to the base report.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Friend WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtCell As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtPersonalWork As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtEmail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtWWPCurrentLevel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtContactOwner As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtDepartment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtUserRole As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistant As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistantPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistantEmail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtBirthday As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label16 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAnniversary As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label17 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtSpouseName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtChildren As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtHobbies As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' MainPhone is bound to the Phone column, TextBox3 to Fax and TextBox1 to ReportsTo, so their
    ''' names do not match their data.
    ''' </summary>
    Friend WithEvents MainPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtBusinessAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label24 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtWebsite As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label25 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAccountManager As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' All four SubReport controls start with Report = Nothing and a height of 0.0625. They are
    ''' stacked at Top 2.875, 2.9375, 3.0 and 3.0625, so each one only takes space when
    ''' Detail1_Format gives it a report.
    ''' </summary>
    Friend WithEvents subOpportunities As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subProjects As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subActivities As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subMeeting As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptContactSnapshot))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCell = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPersonalWork = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEmail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWWPCurrentLevel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContactOwner = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDepartment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUserRole = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistant = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistantPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistantEmail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBirthday = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAnniversary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label17 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSpouseName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtChildren = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtHobbies = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.MainPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBusinessAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtWebsite = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAccountManager = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.subOpportunities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subProjects = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subActivities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subMeeting = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPersonalWork, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWWPCurrentLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactOwner, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDepartment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserRole, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistant, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistantPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistantEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBirthday, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAnniversary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpouseName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtChildren, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHobbies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBusinessAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWebsite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Label8, Me.txtContactName, Me.txtTitle, Me.txtCell, Me.txtPersonalWork, Me.txtEmail, Me.txtWWPCurrentLevel, Me.txtContactOwner, Me.Label9, Me.txtDepartment, Me.Label10, Me.txtUserRole, Me.Label11, Me.TextBox1, Me.Label12, Me.txtAssistant, Me.Label13, Me.txtAssistantPhone, Me.Label14, Me.txtAssistantEmail, Me.Label15, Me.txtBirthday, Me.Label16, Me.txtAnniversary, Me.Label17, Me.txtSpouseName, Me.Label18, Me.txtChildren, Me.Label19, Me.txtHobbies, Me.Label20, Me.txtCompanyName, Me.Label21, Me.MainPhone, Me.Label22, Me.TextBox3, Me.Label23, Me.txtBusinessAddress, Me.Label24, Me.txtWebsite, Me.Label25, Me.txtAccountManager, Me.subOpportunities, Me.subProjects, Me.subActivities, Me.subMeeting})
        Me.Detail1.Height = 3.166667!
        Me.Detail1.Name = "Detail1"
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: White; font-weight: bold; background-color: Black; "
        Me.Label1.Text = "Opportunity Information"
        Me.Label1.Top = 1.4375!
        Me.Label1.Width = 10.0!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.125!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "text-align: right; font-size: 8pt; "
        Me.Label2.Tag = "detail"
        Me.Label2.Text = "Contact"
        Me.Label2.Top = 0.0625!
        Me.Label2.Width = 1.4375!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.125!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "text-align: right; font-size: 8pt; "
        Me.Label3.Tag = "detail"
        Me.Label3.Text = "Title"
        Me.Label3.Top = 0.25!
        Me.Label3.Width = 1.4375!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.125!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "text-align: right; font-size: 8pt; "
        Me.Label4.Tag = "detail"
        Me.Label4.Text = "Cell Phone"
        Me.Label4.Top = 0.4375!
        Me.Label4.Width = 1.4375!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.125!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "text-align: right; font-size: 8pt; "
        Me.Label5.Tag = "detail"
        Me.Label5.Text = "Email"
        Me.Label5.Top = 0.625!
        Me.Label5.Width = 1.4375!
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label6.Height = 0.1875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.125!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "text-align: right; font-size: 8pt; "
        Me.Label6.Tag = "detail"
        Me.Label6.Text = "Personal Work"
        Me.Label6.Top = 0.8125!
        Me.Label6.Width = 1.4375!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.Black
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label7.Border.LeftColor = System.Drawing.Color.Black
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label7.Border.RightColor = System.Drawing.Color.Black
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label7.Border.TopColor = System.Drawing.Color.Black
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.125!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "text-align: right; font-size: 8pt; "
        Me.Label7.Tag = "detail"
        Me.Label7.Text = "Contact WWP Level"
        Me.Label7.Top = 1.0!
        Me.Label7.Width = 1.4375!
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.125!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "text-align: right; font-size: 8pt; "
        Me.Label8.Tag = "detail"
        Me.Label8.Text = "Contact Owner"
        Me.Label8.Top = 1.1875!
        Me.Label8.Width = 1.4375!
        '
        'txtContactName
        '
        Me.txtContactName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtContactName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtContactName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactName.Border.RightColor = System.Drawing.Color.Black
        Me.txtContactName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactName.Border.TopColor = System.Drawing.Color.Black
        Me.txtContactName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactName.DataField = "UserName"
        Me.txtContactName.Height = 0.1875!
        Me.txtContactName.Left = 1.625!
        Me.txtContactName.Name = "txtContactName"
        Me.txtContactName.Style = "font-size: 8pt; "
        Me.txtContactName.Tag = "detail"
        Me.txtContactName.Text = "ContactName"
        Me.txtContactName.Top = 0.0625!
        Me.txtContactName.Width = 1.8125!
        '
        'txtTitle
        '
        Me.txtTitle.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtTitle.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTitle.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtTitle.Border.RightColor = System.Drawing.Color.Black
        Me.txtTitle.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtTitle.Border.TopColor = System.Drawing.Color.Black
        Me.txtTitle.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtTitle.DataField = "Title"
        Me.txtTitle.Height = 0.1875!
        Me.txtTitle.Left = 1.625!
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Style = "font-size: 8pt; "
        Me.txtTitle.Tag = "detail"
        Me.txtTitle.Text = "Title"
        Me.txtTitle.Top = 0.25!
        Me.txtTitle.Width = 1.8125!
        '
        'txtCell
        '
        Me.txtCell.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCell.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCell.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCell.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCell.Border.RightColor = System.Drawing.Color.Black
        Me.txtCell.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCell.Border.TopColor = System.Drawing.Color.Black
        Me.txtCell.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCell.DataField = "Cell"
        Me.txtCell.Height = 0.1875!
        Me.txtCell.Left = 1.625!
        Me.txtCell.Name = "txtCell"
        Me.txtCell.Style = "font-size: 8pt; "
        Me.txtCell.Tag = "detail"
        Me.txtCell.Text = "Cell"
        Me.txtCell.Top = 0.4375!
        Me.txtCell.Width = 1.8125!
        '
        'txtPersonalWork
        '
        Me.txtPersonalWork.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPersonalWork.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtPersonalWork.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPersonalWork.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtPersonalWork.Border.RightColor = System.Drawing.Color.Black
        Me.txtPersonalWork.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtPersonalWork.Border.TopColor = System.Drawing.Color.Black
        Me.txtPersonalWork.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtPersonalWork.Height = 0.1875!
        Me.txtPersonalWork.Left = 1.625!
        Me.txtPersonalWork.Name = "txtPersonalWork"
        Me.txtPersonalWork.Style = "font-size: 8pt; "
        Me.txtPersonalWork.Tag = "detail"
        Me.txtPersonalWork.Text = "PersonalWork"
        Me.txtPersonalWork.Top = 0.8125!
        Me.txtPersonalWork.Width = 1.8125!
        '
        'txtEmail
        '
        Me.txtEmail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEmail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtEmail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEmail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtEmail.Border.RightColor = System.Drawing.Color.Black
        Me.txtEmail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtEmail.Border.TopColor = System.Drawing.Color.Black
        Me.txtEmail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtEmail.DataField = "Email"
        Me.txtEmail.Height = 0.1875!
        Me.txtEmail.Left = 1.625!
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Style = "font-size: 8pt; "
        Me.txtEmail.Tag = "detail"
        Me.txtEmail.Text = "Email"
        Me.txtEmail.Top = 0.625!
        Me.txtEmail.Width = 1.8125!
        '
        'txtWWPCurrentLevel
        '
        Me.txtWWPCurrentLevel.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWWPCurrentLevel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWWPCurrentLevel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWWPCurrentLevel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWWPCurrentLevel.Border.RightColor = System.Drawing.Color.Black
        Me.txtWWPCurrentLevel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWWPCurrentLevel.Border.TopColor = System.Drawing.Color.Black
        Me.txtWWPCurrentLevel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWWPCurrentLevel.Height = 0.1875!
        Me.txtWWPCurrentLevel.Left = 1.625!
        Me.txtWWPCurrentLevel.Name = "txtWWPCurrentLevel"
        Me.txtWWPCurrentLevel.Style = "font-size: 8pt; "
        Me.txtWWPCurrentLevel.Tag = "detail"
        Me.txtWWPCurrentLevel.Text = "WWPCurrentLevel"
        Me.txtWWPCurrentLevel.Top = 1.0!
        Me.txtWWPCurrentLevel.Width = 1.8125!
        '
        'txtContactOwner
        '
        Me.txtContactOwner.Border.BottomColor = System.Drawing.Color.Black
        Me.txtContactOwner.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactOwner.Border.LeftColor = System.Drawing.Color.Black
        Me.txtContactOwner.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactOwner.Border.RightColor = System.Drawing.Color.Black
        Me.txtContactOwner.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactOwner.Border.TopColor = System.Drawing.Color.Black
        Me.txtContactOwner.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtContactOwner.DataField = "ContactOwner"
        Me.txtContactOwner.Height = 0.1875!
        Me.txtContactOwner.Left = 1.625!
        Me.txtContactOwner.Name = "txtContactOwner"
        Me.txtContactOwner.Style = "font-size: 8pt; "
        Me.txtContactOwner.Tag = "detail"
        Me.txtContactOwner.Text = "ContactOwner"
        Me.txtContactOwner.Top = 1.1875!
        Me.txtContactOwner.Width = 1.8125!
        '
        'Label9
        '
        Me.Label9.Border.BottomColor = System.Drawing.Color.Black
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label9.Border.LeftColor = System.Drawing.Color.Black
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label9.Border.RightColor = System.Drawing.Color.Black
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label9.Border.TopColor = System.Drawing.Color.Black
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 0.125!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "text-align: right; font-size: 8pt; "
        Me.Label9.Tag = "detail"
        Me.Label9.Text = "Department"
        Me.Label9.Top = 1.6875!
        Me.Label9.Width = 1.4375!
        '
        'txtDepartment
        '
        Me.txtDepartment.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDepartment.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtDepartment.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDepartment.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtDepartment.Border.RightColor = System.Drawing.Color.Black
        Me.txtDepartment.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtDepartment.Border.TopColor = System.Drawing.Color.Black
        Me.txtDepartment.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtDepartment.DataField = "Department"
        Me.txtDepartment.Height = 0.1875!
        Me.txtDepartment.Left = 1.625!
        Me.txtDepartment.Name = "txtDepartment"
        Me.txtDepartment.Style = "font-size: 8pt; "
        Me.txtDepartment.Tag = "detail"
        Me.txtDepartment.Text = "Department"
        Me.txtDepartment.Top = 1.6875!
        Me.txtDepartment.Width = 1.8125!
        '
        'Label10
        '
        Me.Label10.Border.BottomColor = System.Drawing.Color.Black
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label10.Border.LeftColor = System.Drawing.Color.Black
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label10.Border.RightColor = System.Drawing.Color.Black
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label10.Border.TopColor = System.Drawing.Color.Black
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label10.Height = 0.1875!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.125!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "text-align: right; font-size: 8pt; "
        Me.Label10.Tag = "detail"
        Me.Label10.Text = "Role"
        Me.Label10.Top = 1.875!
        Me.Label10.Width = 1.4375!
        '
        'txtUserRole
        '
        Me.txtUserRole.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUserRole.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtUserRole.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUserRole.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtUserRole.Border.RightColor = System.Drawing.Color.Black
        Me.txtUserRole.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtUserRole.Border.TopColor = System.Drawing.Color.Black
        Me.txtUserRole.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtUserRole.DataField = "UserRole"
        Me.txtUserRole.Height = 0.1875!
        Me.txtUserRole.Left = 1.625!
        Me.txtUserRole.Name = "txtUserRole"
        Me.txtUserRole.Style = "font-size: 8pt; "
        Me.txtUserRole.Tag = "detail"
        Me.txtUserRole.Text = "UserRole"
        Me.txtUserRole.Top = 1.875!
        Me.txtUserRole.Width = 1.8125!
        '
        'Label11
        '
        Me.Label11.Border.BottomColor = System.Drawing.Color.Black
        Me.Label11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label11.Border.LeftColor = System.Drawing.Color.Black
        Me.Label11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label11.Border.RightColor = System.Drawing.Color.Black
        Me.Label11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label11.Border.TopColor = System.Drawing.Color.Black
        Me.Label11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label11.Height = 0.1875!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 0.125!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "text-align: right; font-size: 8pt; "
        Me.Label11.Tag = "detail"
        Me.Label11.Text = "Reports To"
        Me.Label11.Top = 2.0625!
        Me.Label11.Width = 1.4375!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox1.DataField = "ReportsTo"
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 1.625!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; "
        Me.TextBox1.Tag = "detail"
        Me.TextBox1.Text = "ReportsTo"
        Me.TextBox1.Top = 2.0625!
        Me.TextBox1.Width = 1.8125!
        '
        'Label12
        '
        Me.Label12.Border.BottomColor = System.Drawing.Color.Black
        Me.Label12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label12.Border.LeftColor = System.Drawing.Color.Black
        Me.Label12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label12.Border.RightColor = System.Drawing.Color.Black
        Me.Label12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label12.Border.TopColor = System.Drawing.Color.Black
        Me.Label12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label12.Height = 0.1875!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 0.125!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "text-align: right; font-size: 8pt; "
        Me.Label12.Tag = "detail"
        Me.Label12.Text = "Assistant"
        Me.Label12.Top = 2.25!
        Me.Label12.Width = 1.4375!
        '
        'txtAssistant
        '
        Me.txtAssistant.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssistant.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistant.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssistant.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistant.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssistant.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistant.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssistant.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistant.DataField = "Assistant"
        Me.txtAssistant.Height = 0.1875!
        Me.txtAssistant.Left = 1.625!
        Me.txtAssistant.Name = "txtAssistant"
        Me.txtAssistant.Style = "font-size: 8pt; "
        Me.txtAssistant.Tag = "detail"
        Me.txtAssistant.Text = "Assistant"
        Me.txtAssistant.Top = 2.25!
        Me.txtAssistant.Width = 1.8125!
        '
        'Label13
        '
        Me.Label13.Border.BottomColor = System.Drawing.Color.Black
        Me.Label13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label13.Border.LeftColor = System.Drawing.Color.Black
        Me.Label13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label13.Border.RightColor = System.Drawing.Color.Black
        Me.Label13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label13.Border.TopColor = System.Drawing.Color.Black
        Me.Label13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label13.Height = 0.1875!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 0.125!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "text-align: right; font-size: 8pt; "
        Me.Label13.Tag = "detail"
        Me.Label13.Text = "Assistant's Phone"
        Me.Label13.Top = 2.4375!
        Me.Label13.Width = 1.4375!
        '
        'txtAssistantPhone
        '
        Me.txtAssistantPhone.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssistantPhone.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantPhone.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssistantPhone.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantPhone.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssistantPhone.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantPhone.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssistantPhone.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantPhone.DataField = "AssistantPhone"
        Me.txtAssistantPhone.Height = 0.1875!
        Me.txtAssistantPhone.Left = 1.625!
        Me.txtAssistantPhone.Name = "txtAssistantPhone"
        Me.txtAssistantPhone.Style = "font-size: 8pt; "
        Me.txtAssistantPhone.Tag = "detail"
        Me.txtAssistantPhone.Text = "AssistantPhone"
        Me.txtAssistantPhone.Top = 2.4375!
        Me.txtAssistantPhone.Width = 1.8125!
        '
        'Label14
        '
        Me.Label14.Border.BottomColor = System.Drawing.Color.Black
        Me.Label14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label14.Border.LeftColor = System.Drawing.Color.Black
        Me.Label14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label14.Border.RightColor = System.Drawing.Color.Black
        Me.Label14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label14.Border.TopColor = System.Drawing.Color.Black
        Me.Label14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 0.125!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "text-align: right; font-size: 8pt; "
        Me.Label14.Tag = "detail"
        Me.Label14.Text = "Assistant's Email"
        Me.Label14.Top = 2.625!
        Me.Label14.Width = 1.4375!
        '
        'txtAssistantEmail
        '
        Me.txtAssistantEmail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssistantEmail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantEmail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssistantEmail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantEmail.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssistantEmail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantEmail.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssistantEmail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAssistantEmail.DataField = "AssistantEmail"
        Me.txtAssistantEmail.Height = 0.1875!
        Me.txtAssistantEmail.Left = 1.625!
        Me.txtAssistantEmail.Name = "txtAssistantEmail"
        Me.txtAssistantEmail.Style = "font-size: 8pt; "
        Me.txtAssistantEmail.Tag = "detail"
        Me.txtAssistantEmail.Text = "AssistantEmail"
        Me.txtAssistantEmail.Top = 2.625!
        Me.txtAssistantEmail.Width = 1.8125!
        '
        'Label15
        '
        Me.Label15.Border.BottomColor = System.Drawing.Color.Black
        Me.Label15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label15.Border.LeftColor = System.Drawing.Color.Black
        Me.Label15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label15.Border.RightColor = System.Drawing.Color.Black
        Me.Label15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label15.Border.TopColor = System.Drawing.Color.Black
        Me.Label15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label15.Height = 0.1875!
        Me.Label15.HyperLink = Nothing
        Me.Label15.Left = 3.5625!
        Me.Label15.Name = "Label15"
        Me.Label15.Style = "text-align: right; font-size: 8pt; "
        Me.Label15.Tag = "detail"
        Me.Label15.Text = "Birthday"
        Me.Label15.Top = 1.6875!
        Me.Label15.Width = 1.4375!
        '
        'txtBirthday
        '
        Me.txtBirthday.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBirthday.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBirthday.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBirthday.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBirthday.Border.RightColor = System.Drawing.Color.Black
        Me.txtBirthday.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBirthday.Border.TopColor = System.Drawing.Color.Black
        Me.txtBirthday.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBirthday.DataField = "Birthday"
        Me.txtBirthday.Height = 0.1875!
        Me.txtBirthday.Left = 5.0625!
        Me.txtBirthday.Name = "txtBirthday"
        Me.txtBirthday.OutputFormat = resources.GetString("txtBirthday.OutputFormat")
        Me.txtBirthday.Style = "font-size: 8pt; "
        Me.txtBirthday.Tag = "detail"
        Me.txtBirthday.Text = "Birthday"
        Me.txtBirthday.Top = 1.6875!
        Me.txtBirthday.Width = 1.8125!
        '
        'Label16
        '
        Me.Label16.Border.BottomColor = System.Drawing.Color.Black
        Me.Label16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label16.Border.LeftColor = System.Drawing.Color.Black
        Me.Label16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label16.Border.RightColor = System.Drawing.Color.Black
        Me.Label16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label16.Border.TopColor = System.Drawing.Color.Black
        Me.Label16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label16.Height = 0.1875!
        Me.Label16.HyperLink = Nothing
        Me.Label16.Left = 3.5625!
        Me.Label16.Name = "Label16"
        Me.Label16.Style = "text-align: right; font-size: 8pt; "
        Me.Label16.Tag = "detail"
        Me.Label16.Text = "Anniversary"
        Me.Label16.Top = 1.875!
        Me.Label16.Width = 1.4375!
        '
        'txtAnniversary
        '
        Me.txtAnniversary.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAnniversary.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAnniversary.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAnniversary.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAnniversary.Border.RightColor = System.Drawing.Color.Black
        Me.txtAnniversary.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAnniversary.Border.TopColor = System.Drawing.Color.Black
        Me.txtAnniversary.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAnniversary.DataField = "Anniversary"
        Me.txtAnniversary.Height = 0.1875!
        Me.txtAnniversary.Left = 5.0625!
        Me.txtAnniversary.Name = "txtAnniversary"
        Me.txtAnniversary.OutputFormat = resources.GetString("txtAnniversary.OutputFormat")
        Me.txtAnniversary.Style = "font-size: 8pt; "
        Me.txtAnniversary.Tag = "detail"
        Me.txtAnniversary.Text = "Anniversary"
        Me.txtAnniversary.Top = 1.875!
        Me.txtAnniversary.Width = 1.8125!
        '
        'Label17
        '
        Me.Label17.Border.BottomColor = System.Drawing.Color.Black
        Me.Label17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label17.Border.LeftColor = System.Drawing.Color.Black
        Me.Label17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label17.Border.RightColor = System.Drawing.Color.Black
        Me.Label17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label17.Border.TopColor = System.Drawing.Color.Black
        Me.Label17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label17.Height = 0.1875!
        Me.Label17.HyperLink = Nothing
        Me.Label17.Left = 3.5625!
        Me.Label17.Name = "Label17"
        Me.Label17.Style = "text-align: right; font-size: 8pt; "
        Me.Label17.Tag = "detail"
        Me.Label17.Text = "Spouce/Partner"
        Me.Label17.Top = 2.0625!
        Me.Label17.Width = 1.4375!
        '
        'txtSpouseName
        '
        Me.txtSpouseName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSpouseName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtSpouseName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSpouseName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtSpouseName.Border.RightColor = System.Drawing.Color.Black
        Me.txtSpouseName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtSpouseName.Border.TopColor = System.Drawing.Color.Black
        Me.txtSpouseName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtSpouseName.DataField = "SpouseName"
        Me.txtSpouseName.Height = 0.1875!
        Me.txtSpouseName.Left = 5.0625!
        Me.txtSpouseName.Name = "txtSpouseName"
        Me.txtSpouseName.Style = "font-size: 8pt; "
        Me.txtSpouseName.Tag = "detail"
        Me.txtSpouseName.Text = "SpouseName"
        Me.txtSpouseName.Top = 2.0625!
        Me.txtSpouseName.Width = 1.8125!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label18.Height = 0.1875!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 3.5625!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "text-align: right; font-size: 8pt; "
        Me.Label18.Tag = "detail"
        Me.Label18.Text = "Children"
        Me.Label18.Top = 2.25!
        Me.Label18.Width = 1.4375!
        '
        'txtChildren
        '
        Me.txtChildren.Border.BottomColor = System.Drawing.Color.Black
        Me.txtChildren.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtChildren.Border.LeftColor = System.Drawing.Color.Black
        Me.txtChildren.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtChildren.Border.RightColor = System.Drawing.Color.Black
        Me.txtChildren.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtChildren.Border.TopColor = System.Drawing.Color.Black
        Me.txtChildren.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtChildren.DataField = "Children"
        Me.txtChildren.Height = 0.1875!
        Me.txtChildren.Left = 5.0625!
        Me.txtChildren.Name = "txtChildren"
        Me.txtChildren.Style = "font-size: 8pt; "
        Me.txtChildren.Tag = "detail"
        Me.txtChildren.Text = "Children"
        Me.txtChildren.Top = 2.25!
        Me.txtChildren.Width = 1.8125!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label19.Height = 0.1875!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.5625!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "text-align: right; font-size: 8pt; "
        Me.Label19.Tag = "detail"
        Me.Label19.Text = "Hobbies"
        Me.Label19.Top = 2.4375!
        Me.Label19.Width = 1.4375!
        '
        'txtHobbies
        '
        Me.txtHobbies.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHobbies.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtHobbies.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHobbies.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtHobbies.Border.RightColor = System.Drawing.Color.Black
        Me.txtHobbies.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtHobbies.Border.TopColor = System.Drawing.Color.Black
        Me.txtHobbies.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtHobbies.DataField = "Hobbies"
        Me.txtHobbies.Height = 0.1875!
        Me.txtHobbies.Left = 5.0625!
        Me.txtHobbies.Name = "txtHobbies"
        Me.txtHobbies.Style = "font-size: 8pt; "
        Me.txtHobbies.Tag = "detail"
        Me.txtHobbies.Text = "Hobbies"
        Me.txtHobbies.Top = 2.4375!
        Me.txtHobbies.Width = 1.8125!
        '
        'Label20
        '
        Me.Label20.Border.BottomColor = System.Drawing.Color.Black
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label20.Border.LeftColor = System.Drawing.Color.Black
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label20.Border.RightColor = System.Drawing.Color.Black
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label20.Border.TopColor = System.Drawing.Color.Black
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 3.625!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "text-align: right; font-size: 8pt; "
        Me.Label20.Tag = "detail"
        Me.Label20.Text = "Company"
        Me.Label20.Top = 0.0625!
        Me.Label20.Width = 1.4375!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 5.125!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt; "
        Me.txtCompanyName.Tag = "detail"
        Me.txtCompanyName.Text = "CompanyName"
        Me.txtCompanyName.Top = 0.0625!
        Me.txtCompanyName.Width = 1.8125!
        '
        'Label21
        '
        Me.Label21.Border.BottomColor = System.Drawing.Color.Black
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label21.Border.LeftColor = System.Drawing.Color.Black
        Me.Label21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label21.Border.RightColor = System.Drawing.Color.Black
        Me.Label21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label21.Border.TopColor = System.Drawing.Color.Black
        Me.Label21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label21.Height = 0.1875!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 3.625!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "text-align: right; font-size: 8pt; "
        Me.Label21.Tag = "detail"
        Me.Label21.Text = "Main Phone"
        Me.Label21.Top = 0.25!
        Me.Label21.Width = 1.4375!
        '
        'MainPhone
        '
        Me.MainPhone.Border.BottomColor = System.Drawing.Color.Black
        Me.MainPhone.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.MainPhone.Border.LeftColor = System.Drawing.Color.Black
        Me.MainPhone.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.MainPhone.Border.RightColor = System.Drawing.Color.Black
        Me.MainPhone.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.MainPhone.Border.TopColor = System.Drawing.Color.Black
        Me.MainPhone.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.MainPhone.DataField = "Phone"
        Me.MainPhone.Height = 0.1875!
        Me.MainPhone.Left = 5.125!
        Me.MainPhone.Name = "MainPhone"
        Me.MainPhone.Style = "font-size: 8pt; "
        Me.MainPhone.Tag = "detail"
        Me.MainPhone.Text = "MainPhone"
        Me.MainPhone.Top = 0.25!
        Me.MainPhone.Width = 1.8125!
        '
        'Label22
        '
        Me.Label22.Border.BottomColor = System.Drawing.Color.Black
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label22.Border.LeftColor = System.Drawing.Color.Black
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label22.Border.RightColor = System.Drawing.Color.Black
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label22.Border.TopColor = System.Drawing.Color.Black
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label22.Height = 0.1875!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 3.625!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "text-align: right; font-size: 8pt; "
        Me.Label22.Tag = "detail"
        Me.Label22.Text = "Company Fax"
        Me.Label22.Top = 0.4375!
        Me.Label22.Width = 1.4375!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox3.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox3.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.TextBox3.DataField = "Fax"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 5.125!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8pt; "
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = "CompanyName"
        Me.TextBox3.Top = 0.4375!
        Me.TextBox3.Width = 1.8125!
        '
        'Label23
        '
        Me.Label23.Border.BottomColor = System.Drawing.Color.Black
        Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label23.Border.LeftColor = System.Drawing.Color.Black
        Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label23.Border.RightColor = System.Drawing.Color.Black
        Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label23.Border.TopColor = System.Drawing.Color.Black
        Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 3.625!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "text-align: right; font-size: 8pt; "
        Me.Label23.Tag = "detail"
        Me.Label23.Text = "BusinessAddress"
        Me.Label23.Top = 0.8125!
        Me.Label23.Width = 1.4375!
        '
        'txtBusinessAddress
        '
        Me.txtBusinessAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBusinessAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBusinessAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBusinessAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBusinessAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtBusinessAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBusinessAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtBusinessAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtBusinessAddress.DataField = "BusinessAddress"
        Me.txtBusinessAddress.Height = 0.1875!
        Me.txtBusinessAddress.Left = 5.125!
        Me.txtBusinessAddress.Name = "txtBusinessAddress"
        Me.txtBusinessAddress.Style = "font-size: 8pt; "
        Me.txtBusinessAddress.Tag = "detail"
        Me.txtBusinessAddress.Text = "BusinessAddress"
        Me.txtBusinessAddress.Top = 0.8125!
        Me.txtBusinessAddress.Width = 1.8125!
        '
        'Label24
        '
        Me.Label24.Border.BottomColor = System.Drawing.Color.Black
        Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label24.Border.LeftColor = System.Drawing.Color.Black
        Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label24.Border.RightColor = System.Drawing.Color.Black
        Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label24.Border.TopColor = System.Drawing.Color.Black
        Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label24.Height = 0.1875!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 3.625!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "text-align: right; font-size: 8pt; "
        Me.Label24.Tag = "detail"
        Me.Label24.Text = "Website"
        Me.Label24.Top = 0.625!
        Me.Label24.Width = 1.4375!
        '
        'txtWebsite
        '
        Me.txtWebsite.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWebsite.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWebsite.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWebsite.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWebsite.Border.RightColor = System.Drawing.Color.Black
        Me.txtWebsite.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWebsite.Border.TopColor = System.Drawing.Color.Black
        Me.txtWebsite.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtWebsite.DataField = "Website"
        Me.txtWebsite.Height = 0.1875!
        Me.txtWebsite.Left = 5.125!
        Me.txtWebsite.Name = "txtWebsite"
        Me.txtWebsite.Style = "font-size: 8pt; "
        Me.txtWebsite.Tag = "detail"
        Me.txtWebsite.Text = "Website"
        Me.txtWebsite.Top = 0.625!
        Me.txtWebsite.Width = 1.8125!
        '
        'Label25
        '
        Me.Label25.Border.BottomColor = System.Drawing.Color.Black
        Me.Label25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label25.Border.LeftColor = System.Drawing.Color.Black
        Me.Label25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label25.Border.RightColor = System.Drawing.Color.Black
        Me.Label25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label25.Border.TopColor = System.Drawing.Color.Black
        Me.Label25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.Label25.Height = 0.1875!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 3.625!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "text-align: right; font-size: 8pt; "
        Me.Label25.Tag = "detail"
        Me.Label25.Text = "Account Manager"
        Me.Label25.Top = 1.0!
        Me.Label25.Width = 1.4375!
        '
        'txtAccountManager
        '
        Me.txtAccountManager.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAccountManager.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAccountManager.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAccountManager.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAccountManager.Border.RightColor = System.Drawing.Color.Black
        Me.txtAccountManager.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAccountManager.Border.TopColor = System.Drawing.Color.Black
        Me.txtAccountManager.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.txtAccountManager.DataField = "AccountManager"
        Me.txtAccountManager.Height = 0.1875!
        Me.txtAccountManager.Left = 5.125!
        Me.txtAccountManager.Name = "txtAccountManager"
        Me.txtAccountManager.Style = "font-size: 8pt; "
        Me.txtAccountManager.Tag = "detail"
        Me.txtAccountManager.Text = "AccountManager"
        Me.txtAccountManager.Top = 1.0!
        Me.txtAccountManager.Width = 1.8125!
        '
        'subOpportunities
        '
        Me.subOpportunities.Border.BottomColor = System.Drawing.Color.Black
        Me.subOpportunities.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subOpportunities.Border.LeftColor = System.Drawing.Color.Black
        Me.subOpportunities.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subOpportunities.Border.RightColor = System.Drawing.Color.Black
        Me.subOpportunities.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subOpportunities.Border.TopColor = System.Drawing.Color.Black
        Me.subOpportunities.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subOpportunities.CloseBorder = False
        Me.subOpportunities.Height = 0.0625!
        Me.subOpportunities.Left = 0.0!
        Me.subOpportunities.Name = "subOpportunities"
        Me.subOpportunities.Report = Nothing
        Me.subOpportunities.ReportName = ""
        Me.subOpportunities.Top = 2.875!
        Me.subOpportunities.Width = 10.0!
        '
        'subProjects
        '
        Me.subProjects.Border.BottomColor = System.Drawing.Color.Black
        Me.subProjects.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subProjects.Border.LeftColor = System.Drawing.Color.Black
        Me.subProjects.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subProjects.Border.RightColor = System.Drawing.Color.Black
        Me.subProjects.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subProjects.Border.TopColor = System.Drawing.Color.Black
        Me.subProjects.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subProjects.CloseBorder = False
        Me.subProjects.Height = 0.0625!
        Me.subProjects.Left = 0.0!
        Me.subProjects.Name = "subProjects"
        Me.subProjects.Report = Nothing
        Me.subProjects.ReportName = ""
        Me.subProjects.Top = 2.9375!
        Me.subProjects.Width = 10.0!
        '
        'subActivities
        '
        Me.subActivities.Border.BottomColor = System.Drawing.Color.Black
        Me.subActivities.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subActivities.Border.LeftColor = System.Drawing.Color.Black
        Me.subActivities.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subActivities.Border.RightColor = System.Drawing.Color.Black
        Me.subActivities.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subActivities.Border.TopColor = System.Drawing.Color.Black
        Me.subActivities.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subActivities.CloseBorder = False
        Me.subActivities.Height = 0.0625!
        Me.subActivities.Left = 0.0!
        Me.subActivities.Name = "subActivities"
        Me.subActivities.Report = Nothing
        Me.subActivities.ReportName = ""
        Me.subActivities.Top = 3.0!
        Me.subActivities.Width = 10.0!
        '
        'subMeeting
        '
        Me.subMeeting.Border.BottomColor = System.Drawing.Color.Black
        Me.subMeeting.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subMeeting.Border.LeftColor = System.Drawing.Color.Black
        Me.subMeeting.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subMeeting.Border.RightColor = System.Drawing.Color.Black
        Me.subMeeting.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subMeeting.Border.TopColor = System.Drawing.Color.Black
        Me.subMeeting.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
        Me.subMeeting.CloseBorder = False
        Me.subMeeting.Height = 0.0625!
        Me.subMeeting.Left = 0.0!
        Me.subMeeting.Name = "subMeeting"
        Me.subMeeting.Report = Nothing
        Me.subMeeting.ReportName = ""
        Me.subMeeting.Top = 3.0625!
        Me.subMeeting.Width = 10.0!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'rptContactSnapshot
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo" &
            "nt-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPersonalWork, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWWPCurrentLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactOwner, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDepartment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserRole, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistant, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistantPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistantEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBirthday, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAnniversary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpouseName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtChildren, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHobbies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBusinessAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWebsite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' The title text comes from localize with key 35857 and is passed to setLayout together with
    ''' the report itself.
    ''' </summary>
    Private Sub rptContactSnapshot_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' The localize key 35857 matches the S_35857 entry in the language table loaded in New.
        setLayout(Me, localize("|35857|Contact Snapshot|"), 1, "", 1, Nothing, "")

        ' Scope values other than 0 to 3 match no case, so both filters stay empty and every row
        ' is shown, the same as Complete.
        Select Case m.OverrideBlank(Scope, 0L, "")
            ' Both fields are set explicitly to empty, so any filter text they already hold is
            ' dropped when the scope is Complete.
            Case 0 'Complete
                ActivityFilter = ""
                MeetingFilter = ""
            Case 1 'Past Month
                ' Month and year limits count back from the moment the report starts. For example,
                ' 31 March minus one month gives the last day of February, because DateAdd clamps
                ' to the month's end. The date becomes filter text in the current culture's date
                ' format.
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Month, -1, Now) & "'"
                ' Meetings are cut on EventEnd, so a meeting that started before the cutoff but
                ' ended after it is still listed.
                MeetingFilter = "EventEnd >= '" & DateAdd(DateInterval.Month, -1, Now) & "'"
            Case 2 'Past Year
                ' Now is evaluated once for each filter, so the activity and meeting cutoffs can
                ' differ by the time between the two calls.
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Year, -1, Now) & "'"
                MeetingFilter = "EventEnd >= '" & DateAdd(DateInterval.Year, -1, Now) & "'"
            Case 3 'Future
                ' In the Future scope, activities are limited by the Completed flag rather than by
                ' a date, while meetings are limited to those ending from now on.
                ActivityFilter = "Completed = 0"
                ' The Future meeting limit is the moment ReportStart runs, so a meeting that ended
                ' earlier the same day is excluded.
                MeetingFilter = "EventEnd >= '" & Now() & "'"
        End Select
    End Sub

#Region " Event Handlers "


    ''' <summary>
    ''' This runs once per detail record and fills both address boxes and all four subreports.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' txtWWPCurrentLevel has no DataField in the designer, so this line is its only source.
        ' The value "1" is passed to m.OverrideBlank as the second argument.
        txtWWPCurrentLevel.Value = m.OverrideBlank(Fields("WWPCurrentLevel").Value, "1")

        Dim a1 As String
        Dim a2 As String
        Dim a3 As String
        Dim City As String
        Dim State As String
        Dim PostalCode As String
        Dim Country As String


        City = ""
        a1 = m.OverrideBlank(Fields("Address1").Value)
        a2 = m.OverrideBlank(Fields("Address2").Value)
        a3 = m.OverrideBlank(Fields("Address3").Value)
        City = City & m.OverrideBlank(Fields("City").Value)
        State = m.OverrideBlank(Fields("State").Value)
        PostalCode = m.OverrideBlank(Fields("PostalCode").Value)
        Country = m.OverrideBlank(Fields("Country").Value)

        ' txtPersonalWork also has no DataField, so formatAddress on the Address1 to Country
        ' columns of the current record is the only thing that fills it.
        txtPersonalWork.Value = formatAddress(a1, a2, a3, City, State, PostalCode, Country)


        ' All seven locals are reassigned here, so no part of the personal address carries into
        ' the business address.
        a1 = m.OverrideBlank(Fields("CompanyAddress1").Value)
        a2 = m.OverrideBlank(Fields("CompanyAddress2").Value)
        a3 = m.OverrideBlank(Fields("CompanyAddress3").Value)
        City = m.OverrideBlank(Fields("CompanyCity").Value)
        State = m.OverrideBlank(Fields("CompanyState").Value)
        PostalCode = m.OverrideBlank(Fields("CompanyPostalCode").Value)
        Country = m.OverrideBlank(Fields("CompanyCountry").Value)

        txtBusinessAddress.Value = formatAddress(a1, a2, a3, City, State, PostalCode, Country)

        d.RemoveParameters(False)
        ' The same d and dv serve all four queries. Parameters are removed before each one, so no
        ' earlier query's parameters carry over.
        d.AddParameter("@UserKey", ContactUserKey, 0, 0)
        ' The Active = 1 condition is applied afterwards on the in-memory DataView, not in the
        ' procedure call, so the query itself returns inactive opportunities as well.
        dv = d.ExecuteDataView("sptLeadInfoByContact")
        ' When d.Populated is False, dv is not read and subOpportunities keeps Report = Nothing.
        If d.Populated Then
            ' Only opportunities with Active = 1 are listed.
            dv.RowFilter = "Active = 1"
            If dv.Count > 0 Then
                ' The subreport is attached only when rows remain. Otherwise Report stays Nothing,
                ' as set in the designer, and the section prints empty.
                Dim op As New rptContactSnapshotOpportunity
                op.DataSource = dv
                subOpportunities.Report = op
            End If
        End If

        d.RemoveParameters(False)
        ' Only the project query receives the viewing user's UserKey. In the other queries,
        ' @UserKey carries ContactUserKey.
        d.AddParameter("@ContactUserKey", ContactUserKey, 0, 0)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        ' No RowFilter is set on this view, so Scope does not limit the project list.
        dv = d.ExecuteDataView("sptRptContactSnapshotProject")
        If d.Populated Then
            If dv.Count > 0 Then
                Dim op As New rptContactSnapshotProject
                op.DataSource = dv
                subProjects.Report = op
            End If
        End If

        ' Without this right, the activity history is not queried at all and subActivities stays
        ' empty.
        If ViewOtherActivitiesRight Then
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", ContactUserKey, 0, 0)
            ' The activity procedure receives the contact's key, while the viewing user's UserKey
            ' is used only later, in the row filter.
            dv = d.ExecuteDataView("sptActivityGetHistoryByContact")

            If d.Populated Then
                ' FolderKeys must not be Nothing when ViewOtherActivitiesRight is True, or Length
                ' throws here. Folder key 0 is always added, so "5,7" becomes "5,7,0" and an empty
                ' list becomes "0".
                If FolderKeys.Length > 0 Then
                    FolderKeys &= ","
                End If
                FolderKeys &= "0"
                ' ActivityFilter ends with " AND " only when it already holds a scope condition,
                ' so the Complete scope produces no leading AND.
                If ActivityFilter.Length > 0 Then
                    ActivityFilter &= " AND "
                End If
                ' A private activity shows only when its AssignedUserKey equals UserKey.
                ' Non-private rows show to everyone who passes the folder test.
                dv.RowFilter = ActivityFilter & "CMFolderKey IN (" & FolderKeys & ") AND (Private = 0 OR (Private = 1 AND AssignedUserKey = " & UserKey & "))"

                If dv.Count > 0 Then
                    ' The activity rows are shown with the rptOpportunitySnapshotActivity class,
                    ' which is the only subreport here whose name does not start with
                    ' rptContactSnapshot.
                    Dim op As New rptOpportunitySnapshotActivity
                    op.DataSource = dv
                    ' Only the activity subreport is given this report's culture.
                    op.culture = Me.culture
                    subActivities.Report = op
                End If
            End If
        End If

        ' The meeting query runs whether or not the activity block ran, and its parameters are
        ' cleared even when the activity block was skipped.
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", ContactUserKey, 0, 0)
        dv = d.ExecuteDataView("sptCalendarInfoByContact")
        If d.Populated Then
            ' An empty MeetingFilter, from the Complete scope, keeps every meeting row.
            dv.RowFilter = MeetingFilter
            If dv.Count > 0 Then
                Dim cl As New rptContactSnapshotMeeting
                cl.DataSource = dv
                subMeeting.Report = cl
            End If
        End If
    End Sub

#End Region
End Class
End Namespace
