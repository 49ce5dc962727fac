<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptCalendarToDo
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptCalendarToDo))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.box = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.rtToolTip = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.srCalendars = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnCount = 2
        Me.Detail1.ColumnSpacing = 0.1!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.box, Me.rtToolTip})
        Me.Detail1.Height = 0.3645833!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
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
        Me.txtSubject.Height = 0.125!
        Me.txtSubject.Left = 0.3125!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "ddo-char-set: 0; font-weight: bold; font-size: 6.75pt; "
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.0!
        Me.txtSubject.Width = 3.3125!
        '
        'box
        '
        Me.box.Border.BottomColor = System.Drawing.Color.Black
        Me.box.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.LeftColor = System.Drawing.Color.Black
        Me.box.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.RightColor = System.Drawing.Color.Black
        Me.box.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.TopColor = System.Drawing.Color.Black
        Me.box.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Height = 0.13!
        Me.box.Left = 0.14!
        Me.box.Name = "box"
        Me.box.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, System.Nullable(Of Single)))
        Me.box.Top = 0.03125!
        Me.box.Width = 0.14!
        '
        'rtToolTip
        '
        Me.rtToolTip.AutoReplaceFields = True
        Me.rtToolTip.BackColor = System.Drawing.Color.Transparent
        Me.rtToolTip.Border.BottomColor = System.Drawing.Color.Black
        Me.rtToolTip.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.rtToolTip.Border.LeftColor = System.Drawing.Color.Black
        Me.rtToolTip.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.rtToolTip.Border.RightColor = System.Drawing.Color.Black
        Me.rtToolTip.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.rtToolTip.Border.TopColor = System.Drawing.Color.Black
        Me.rtToolTip.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.rtToolTip.CanShrink = True
        Me.rtToolTip.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtToolTip.ForeColor = System.Drawing.Color.Black
        Me.rtToolTip.Height = 0.13!
        Me.rtToolTip.Left = 0.3125!
        Me.rtToolTip.Name = "rtToolTip"
        Me.rtToolTip.RTF = resources.GetString("rtToolTip.RTF")
        Me.rtToolTip.Top = 0.1875!
        Me.rtToolTip.Width = 3.31!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.ColumnGroupKeepTogether = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDate})
        Me.GroupHeader1.DataField = "formattedDate"
        Me.GroupHeader1.Height = 0.3125!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtDate
        '
        Me.txtDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.DataField = "formattedDate"
        Me.txtDate.Height = 0.1875!
        Me.txtDate.Left = 0.0625!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Style = "ddo-char-set: 0; font-weight: bold; font-size: 9.75pt; "
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0.0625!
        Me.txtDate.Width = 3.5!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1})
        Me.GroupFooter1.Height = 0.04166667!
        Me.GroupFooter1.Name = "GroupFooter1"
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
        Me.Line1.Left = 0.1!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.0!
        Me.Line1.Width = 3.52!
        Me.Line1.X1 = 0.1!
        Me.Line1.X2 = 3.62!
        Me.Line1.Y1 = 0.0!
        Me.Line1.Y2 = 0.0!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.ColumnGroupKeepTogether = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtType})
        Me.GroupHeader2.DataField = "allDay"
        Me.GroupHeader2.Height = 0.1458333!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtType
        '
        Me.txtType.Border.BottomColor = System.Drawing.Color.Black
        Me.txtType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.LeftColor = System.Drawing.Color.Black
        Me.txtType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.RightColor = System.Drawing.Color.Black
        Me.txtType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.TopColor = System.Drawing.Color.Black
        Me.txtType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Height = 0.125!
        Me.txtType.Left = 0.125!
        Me.txtType.Name = "txtType"
        Me.txtType.Style = "color: Black; ddo-char-set: 1; font-weight: normal; background-color: Gainsboro; f" &
    "ont-size: 6.75pt; "
        Me.txtType.Text = Nothing
        Me.txtType.Top = 0.0!
        Me.txtType.Width = 3.5!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.01041667!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        Me.ReportHeader1.Visible = False
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srCalendars})
        Me.ReportFooter1.Height = 0.375!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'srCalendars
        '
        Me.srCalendars.Border.BottomColor = System.Drawing.Color.Black
        Me.srCalendars.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srCalendars.Border.LeftColor = System.Drawing.Color.Black
        Me.srCalendars.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srCalendars.Border.RightColor = System.Drawing.Color.Black
        Me.srCalendars.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srCalendars.Border.TopColor = System.Drawing.Color.Black
        Me.srCalendars.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srCalendars.CloseBorder = False
        Me.srCalendars.Height = 0.375!
        Me.srCalendars.Left = 0.0!
        Me.srCalendars.Name = "srCalendars"
        Me.srCalendars.Report = Nothing
        Me.srCalendars.ReportName = "SubReport1"
        Me.srCalendars.Tag = ""
        Me.srCalendars.Top = 0.0!
        Me.srCalendars.Width = 3.625!
        '
        'rptCalendarToDo
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.458333!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight" &
            ": normal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Friend WithEvents txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Friend WithEvents txtType As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents box As GrapeCity.ActiveReports.SectionReportModel.Shape
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Friend WithEvents srCalendars As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents rtToolTip As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
End Class
