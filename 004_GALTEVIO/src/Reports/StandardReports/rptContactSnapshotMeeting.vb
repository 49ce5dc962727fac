' Lays out a meeting history as an ActiveReports section report: a report header holds a black
' title banner and bold column headings, and each detail row shows one record's EventStart,
' Location, ProjectFullName, Opportunity, TypeName, Subject and Organizer fields, with Description
' on a second line. The constructor builds every control, then loads translated captions keyed by
' control Name. The ReportStart handler then passes the whole report to the inherited setLayout.
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework.Utility
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Word
Imports wj.framework.configuration
Imports wj.framework.lang.lang

Namespace Reports.StandardReports
Partial Public Class rptContactSnapshotMeeting
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' InitializeComponent runs first so the controls named in the caption table already exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Each key in this caption table is the Name of a detail text box below, with English,
        ' French, Spanish and German text, so renaming a control means renaming its key here too.
        loadLanguage("{'txtSubject':{'FR':'Objet','stringKey':34046,'text':'Subject','ES':'Asunto','DE':'Betreff'},'txtOpportunity':{'FR':'Occasion','stringKey':34047,'text':'Opportunity','ES':'Oportunidad','DE':'Gelegenheit'},'ProjectFullName':{'FR':'ProjetFullName','stringKey':34048,'text':'ProjectFullName','ES':'ProjectFullName','DE':'ProjectFullName'},'txtEventStart':{'FR':'EventStart','stringKey':34049,'text':'EventStart','ES':'EventStart','DE':'EventStart'},'txtTypeName':{'FR':'Typename','stringKey':34050,'text':'TypeName','ES':'Typename','DE':'Typename'},'txtDescription':{'FR':'Description','stringKey':34051,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'txtLocation':{'FR':'Emplacement','stringKey':34052,'text':'Location','ES':'Ubicación','DE':'Lage'},'txtOrganizer':{'FR':'Organisateur','stringKey':34053,'text':'Organizer','ES':'Organizador','DE':'Veranstalter'}}")
    End Sub

#Region "Report Layout Routine"

    ''' <summary>
    ''' ReportStart fires once per run before any section is formatted, so the layout is applied a
    ''' single time and not per row.
    ''' </summary>
    Private Sub rptContactSnapshotMeeting_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' This runs at ReportStart, after the constructor has created the controls and loaded
        ' captions.
        setLayout(Me, "", 1, "", 1, Nothing, "")
    End Sub

#End Region

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
        End If
        ' This runs whether or not disposing is set, so the base report always gets to release its
        ' own resources.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptContactSnapshotMeeting))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtEventStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOpportunity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTypeName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrganizer = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLocation = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtEventStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectFullName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpportunity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrganizer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtEventStart, Me.ProjectFullName, Me.txtOpportunity, Me.txtTypeName, Me.txtSubject, Me.txtOrganizer, Me.txtLocation, Me.txtDescription})
        Me.Detail1.Height = 0.28125!
        Me.Detail1.Name = "Detail1"
        '
        'txtEventStart
        '
        Me.txtEventStart.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEventStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEventStart.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEventStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEventStart.Border.RightColor = System.Drawing.Color.Black
        Me.txtEventStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEventStart.Border.TopColor = System.Drawing.Color.Black
        Me.txtEventStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEventStart.DataField = "EventStart"
        Me.txtEventStart.Height = 0.1875!
        Me.txtEventStart.Left = 0.125!
        Me.txtEventStart.Name = "txtEventStart"
        Me.txtEventStart.OutputFormat = resources.GetString("txtEventStart.OutputFormat")
        Me.txtEventStart.Style = "font-size: 8pt; "
        Me.txtEventStart.Tag = "detail"
        Me.txtEventStart.Text = "EventStart"
        Me.txtEventStart.Top = 0!
        Me.txtEventStart.Width = 0.75!
        '
        'ProjectFullName
        '
        Me.ProjectFullName.Border.BottomColor = System.Drawing.Color.Black
        Me.ProjectFullName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectFullName.Border.LeftColor = System.Drawing.Color.Black
        Me.ProjectFullName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectFullName.Border.RightColor = System.Drawing.Color.Black
        Me.ProjectFullName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectFullName.Border.TopColor = System.Drawing.Color.Black
        Me.ProjectFullName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectFullName.DataField = "ProjectFullName"
        Me.ProjectFullName.Height = 0.1875!
        Me.ProjectFullName.Left = 1.8125!
        Me.ProjectFullName.Name = "ProjectFullName"
        Me.ProjectFullName.Style = "font-size: 8pt; "
        Me.ProjectFullName.Tag = "detail"
        Me.ProjectFullName.Text = "ProjectFullName"
        Me.ProjectFullName.Top = 0!
        Me.ProjectFullName.Width = 1.4375!
        '
        'txtOpportunity
        '
        Me.txtOpportunity.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOpportunity.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOpportunity.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOpportunity.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOpportunity.Border.RightColor = System.Drawing.Color.Black
        Me.txtOpportunity.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOpportunity.Border.TopColor = System.Drawing.Color.Black
        Me.txtOpportunity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOpportunity.DataField = "Opportunity"
        Me.txtOpportunity.Height = 0.1875!
        Me.txtOpportunity.Left = 3.3125!
        Me.txtOpportunity.Name = "txtOpportunity"
        Me.txtOpportunity.Style = "font-size: 8pt; "
        Me.txtOpportunity.Tag = "detail"
        Me.txtOpportunity.Text = "Opportunity"
        Me.txtOpportunity.Top = 0!
        Me.txtOpportunity.Width = 1.75!
        '
        'txtTypeName
        '
        Me.txtTypeName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTypeName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTypeName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTypeName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTypeName.Border.RightColor = System.Drawing.Color.Black
        Me.txtTypeName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTypeName.Border.TopColor = System.Drawing.Color.Black
        Me.txtTypeName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTypeName.DataField = "TypeName"
        Me.txtTypeName.Height = 0.1875!
        Me.txtTypeName.Left = 5.125!
        Me.txtTypeName.Name = "txtTypeName"
        Me.txtTypeName.Style = "font-size: 8pt; "
        Me.txtTypeName.Tag = "detail"
        Me.txtTypeName.Text = "TypeName"
        Me.txtTypeName.Top = 0!
        Me.txtTypeName.Width = 0.75!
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
        Me.txtSubject.Left = 5.9375!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 8pt; "
        Me.txtSubject.Tag = "detail"
        Me.txtSubject.Text = "Subject"
        Me.txtSubject.Top = 0!
        Me.txtSubject.Width = 2.9375!
        '
        'txtOrganizer
        '
        Me.txtOrganizer.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOrganizer.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrganizer.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOrganizer.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrganizer.Border.RightColor = System.Drawing.Color.Black
        Me.txtOrganizer.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrganizer.Border.TopColor = System.Drawing.Color.Black
        Me.txtOrganizer.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrganizer.DataField = "Organizer"
        Me.txtOrganizer.Height = 0.1875!
        Me.txtOrganizer.Left = 8.9375!
        Me.txtOrganizer.Name = "txtOrganizer"
        Me.txtOrganizer.Style = "font-size: 8pt; "
        Me.txtOrganizer.Tag = "detail"
        Me.txtOrganizer.Text = "Organizer"
        Me.txtOrganizer.Top = 0!
        Me.txtOrganizer.Width = 0.9375!
        '
        'txtLocation
        '
        Me.txtLocation.Border.BottomColor = System.Drawing.Color.Black
        Me.txtLocation.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLocation.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLocation.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLocation.Border.RightColor = System.Drawing.Color.Black
        Me.txtLocation.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLocation.Border.TopColor = System.Drawing.Color.Black
        Me.txtLocation.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLocation.DataField = "Location"
        Me.txtLocation.Height = 0.1875!
        Me.txtLocation.Left = 0.9375!
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.OutputFormat = resources.GetString("txtLocation.OutputFormat")
        Me.txtLocation.Style = "font-size: 8pt; "
        Me.txtLocation.Tag = "detail"
        Me.txtLocation.Text = "Location"
        Me.txtLocation.Top = 0!
        Me.txtLocation.Width = 0.8125!
        '
        'txtDescription
        '
        Me.txtDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.0625!
        Me.txtDescription.Left = 0.125!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = ""
        Me.txtDescription.Text = "Description"
        Me.txtDescription.Top = 0.1875!
        Me.txtDescription.Width = 9.75!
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
        Me.Label1.Left = 0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: White; font-weight: bold; background-color: Black; "
        Me.Label1.Text = "Meeting History to Date"
        Me.Label1.Top = 0!
        Me.Label1.Width = 10.0!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Label8})
        Me.ReportHeader1.Height = 0.4895833!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.9375!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label2.Tag = "heading"
        Me.Label2.Text = "Location"
        Me.Label2.Top = 0.25!
        Me.Label2.Width = 0.8125!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.125!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Meeting Date"
        Me.Label3.Top = 0.25!
        Me.Label3.Width = 0.75!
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
        Me.Label4.Left = 1.8125!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "Project"
        Me.Label4.Top = 0.25!
        Me.Label4.Width = 1.4375!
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
        Me.Label5.Left = 3.3125!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label5.Tag = "heading"
        Me.Label5.Text = "Opportunity"
        Me.Label5.Top = 0.25!
        Me.Label5.Width = 1.75!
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
        Me.Label6.Left = 5.125!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label6.Tag = "heading"
        Me.Label6.Text = "Meeting Type"
        Me.Label6.Top = 0.25!
        Me.Label6.Width = 0.75!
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
        Me.Label7.Left = 5.9375!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label7.Tag = "heading"
        Me.Label7.Text = "Subject"
        Me.Label7.Top = 0.25!
        Me.Label7.Width = 2.875!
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
        Me.Label8.Left = 8.875!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Organizer"
        Me.Label8.Top = 0.25!
        Me.Label8.Width = 1.0!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptContactSnapshotMeeting
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size: 1" &
            "0pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtEventStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectFullName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpportunity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrganizer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
    ''' <summary>
    ''' The page header and page footer both have height 0. The headings therefore live in
    ''' ReportHeader1 and print once at the top of the report, not on every page.
    ''' </summary>
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' Detail height 0.28125 holds the 0.1875 field row plus Description at top 0.1875 and height
    ''' 0.0625, which ends at 0.25 and leaves 0.03125 spare.
    ''' </summary>
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' The banner runs from Left 0 across the full 10-inch PrintWidth.
    ''' </summary>
    Friend WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' Label2 to Label6 share Left and Width with the text box under them. For example, Label4 and
    ''' ProjectFullName both sit at 1.8125 with width 1.4375, so moving a column means moving both.
    ''' </summary>
    Friend WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Detail boxes run left to right as EventStart 0.125, Location 0.9375, ProjectFullName 1.8125,
    ''' Opportunity 3.3125, TypeName 5.125, Subject 5.9375 and Organizer 8.9375. EventStart and
    ''' Location take their OutputFormat from the resource file.
    ''' </summary>
    Friend WithEvents txtEventStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ProjectFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtOpportunity As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtTypeName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtOrganizer As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtLocation As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Description is the one detail box with no Tag and an empty Style. It spans 9.75 inches on
    ''' the second line, from 0.125 to 9.875.
    ''' </summary>
    Friend WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
End Class
End Namespace
