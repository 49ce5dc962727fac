' Prints one row per record in an ActiveReports section report, with a caption on the left and the
' field's value beside it. The constructor builds the layout and then applies the translated
' caption text. Detail_Format restyles every row before it prints: display type 8 becomes a
' full-width grey heading, and other rows show their value through formatCF in the plain text box.
Imports GALTEVIO.Language.LanguageUtils
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptLGFormDetailCF
    Inherits ActiveReportBase

#Region "ActiveReports Designer generated code"

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Public WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Public txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents txtFieldValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox

#End Region

    Public Sub New()
        InitializeComponent()
        ' This must follow InitializeComponent, because the translation entry names the txtCaption
        ' control that it creates.
        loadLanguage("{'txtCaption':{'FR':'Légende','stringKey':34132,'text':'Caption','ES':'Título','DE':'Beschriftung'}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptFormDetailCF))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCaption, Me.rtfFieldValue, Me.txtFieldValue})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'txtCaption
        '
        Me.txtCaption.CanShrink = True
        Me.txtCaption.DataField = "Caption"
        Me.txtCaption.Height = 0.15625!
        Me.txtCaption.Left = 0!
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Style = "font-size: 10pt; font-weight: normal"
        Me.txtCaption.Text = "Caption"
        Me.txtCaption.Top = 0.015625!
        Me.txtCaption.Width = 1.5!
        '
        'rtfFieldValue
        '
        Me.rtfFieldValue.AutoReplaceFields = True
        Me.rtfFieldValue.DataField = "FieldValue"
        Me.rtfFieldValue.SelectionStart = 0
        Me.rtfFieldValue.SelectionLength = Me.rtfFieldValue.Text.Length
        Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtfFieldValue.Height = 0.156!
        Me.rtfFieldValue.Left = 1.5!
        Me.rtfFieldValue.Name = "rtfFieldValue"
        Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
        Me.rtfFieldValue.Top = 0!
        Me.rtfFieldValue.Visible = False
        Me.rtfFieldValue.Width = 5.521!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtFieldValue
        '
        Me.txtFieldValue.CanShrink = True
        Me.txtFieldValue.DataField = "FieldValue"
        Me.txtFieldValue.Height = 0.156!
        Me.txtFieldValue.Left = 1.5!
        Me.txtFieldValue.Name = "txtFieldValue"
        Me.txtFieldValue.Style = "font-size: 10pt"
        Me.txtFieldValue.Text = "FieldValue"
        Me.txtFieldValue.Top = 0!
        Me.txtFieldValue.Width = 5.521!
        '
        'rptFormDetailCF
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.135417!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs once per record, and control settings carry over from the previous record, so each one
    ''' is set again here.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' The rich text box shares the value's position, so it is hidden on every record to leave
        ' the plain text box as the only visible value.
        rtfFieldValue.Visible = False
        txtFieldValue.Visible = True

        ' Display type 8 is a heading row: grey background, with the caption widened to 7 inches
        ' to fill the 7.135-inch print width.
        If Fields("DisplayType").Value = 8 Then
            Detail.BackColor = System.Drawing.Color.LightGray
            txtCaption.Width = 7
        Else
            ' Restore white so a heading's grey does not carry into the next row.
            Detail.BackColor = System.Drawing.Color.White
            ' Returns the caption to its designer width so it ends where the value column starts,
            ' at 1.5 inches.
            txtCaption.Width = 1.5
            ' Empty values print blank and skip formatCF.
            If m.OverrideNull(Fields("FieldValue").Value).Length > 0 Then
                ' The record's DisplayType and DecimalPlaces tell formatCF how to render the
                ' value.
                txtFieldValue.Text = formatCF(CInt(Fields("DisplayType").Value), Fields("FieldValue").Value, Fields("DecimalPlaces").Value)
            Else
                txtFieldValue.Text = ""
            End If
        End If
    End Sub

    Private Sub rptFormDetailCF_PageStart(sender As Object, e As EventArgs) Handles MyBase.PageStart

    End Sub

    Private Sub rptFormDetailCF_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
    End Sub
End Class
End Namespace
