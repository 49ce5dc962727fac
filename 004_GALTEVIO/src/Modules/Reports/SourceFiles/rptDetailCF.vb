' Lays out one record per line as a caption beside its value, in an ActiveReports section report
' with empty page header and footer. InitializeComponent builds the controls, binds them to the
' Caption and FieldValue columns and attaches an OleDB data source whose connection string and SQL
' are empty. Detail_Format then runs for each record and uses its DisplayType column to choose the
' row's look and to rewrite the value text. Dates, comma lists, postal addresses and HTML are
' reformatted there; a value that is null is left as bound.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing.Drawing2D
Namespace Modules.Reports.SourceFiles
Public Class rptDetailCF
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' Format uses this helper only for StripHTML and OverrideNull.
    ''' </summary>
    Dim u As New GALTEVIO.Framework.Utilities

    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReports Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Public WithEvents txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to FieldValue like txtFieldValue, but hidden at design time, and Detail_Format hides
    ''' it again for every record.
    ''' </summary>
    Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Public WithEvents txtFieldValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptDetailCF))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCaption, Me.txtFieldValue, Me.rtfFieldValue})
        Me.Detail.Height = 0.1958333!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtCaption
        '
        Me.txtCaption.DataField = "Caption"
        Me.txtCaption.Height = 0.1875!
        Me.txtCaption.Left = 0.0!
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Style = "font-size: 8pt"
        Me.txtCaption.Text = "Caption"
        Me.txtCaption.Top = 0.0!
        Me.txtCaption.Width = 1.5!
        '
        'txtFieldValue
        '
        Me.txtFieldValue.DataField = "FieldValue"
        Me.txtFieldValue.Height = 0.1875!
        Me.txtFieldValue.Left = 1.531!
        Me.txtFieldValue.Name = "txtFieldValue"
        Me.txtFieldValue.Style = "font-size: 8pt"
        Me.txtFieldValue.Text = "FieldValue"
        Me.txtFieldValue.Top = 0.0!
        Me.txtFieldValue.Width = 3.96875!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rtfFieldValue
        '
        Me.rtfFieldValue.AutoReplaceFields = True
        Me.rtfFieldValue.DataField = "FieldValue"
        Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtfFieldValue.Height = 0.187!
        Me.rtfFieldValue.Left = 1.531!
        Me.rtfFieldValue.Name = "rtfFieldValue"
        Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
        Me.rtfFieldValue.Top = 0.0!
        Me.rtfFieldValue.Visible = False
        Me.rtfFieldValue.Width = 3.969001!
        '
        'rptDetailCF
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 5.5625!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" & _
                    "; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" & _
                    "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" & _
                    "; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        ' Format runs once per record and these controls keep their state between records, so
        ' visibility is reset here before the field type is checked.
        Me.rtfFieldValue.Visible = False
        Me.txtFieldValue.Visible = True
        ' A type 8 row is drawn as a gray band with a caption 7 inches wide. None of the value
        ' rewriting in the Else branch runs for it.
        If Me.Fields("DisplayType").Value = 8 Then
            Me.Detail.BackColor = Color.LightGray
            Me.txtCaption.Width = 7
        Else
            Me.Detail.BackColor = Color.Transparent
            ' The heading branch widens the caption, so every other row must set it back to 1.5.
            Me.txtCaption.Width = 1.5
            If Me.Fields("DisplayType").Value = 3 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                'dates
                Try
                    ' The stored value is parsed as US English (LCID 1033) no matter the machine's
                    ' culture, then shown in the local short date pattern.
                    Me.txtFieldValue.Text = Format(Date.Parse(Me.Fields("FieldValue").Value, New System.Globalization.CultureInfo(1033)), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                Catch
                    ' A value that will not parse is shown as stored.
                    Me.txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If
            If Me.Fields("DisplayType").Value = 10 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                'strings
                Try
                    ' For example, "a,b" becomes "a, b".
                    Me.txtFieldValue.Text = Replace(Me.Fields("FieldValue").Value, ",", ", ")
                Catch
                    Me.txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If
            ' Postal address parts are stored with "|" between them, so "1 Main St|Springfield"
            ' becomes "1 Main St, Springfield".
            If Me.Fields("DisplayType").Value = 13 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                'PostalAddress
                Try
                    Me.txtFieldValue.Text = Replace(Me.Fields("FieldValue").Value, "|", ", ")
                Catch
                    Me.txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If

            ' Type 12 shows the ValueList column, not FieldValue.
            If Me.Fields("DisplayType").Value = 12 And Not IsDBNull(Me.Fields("ValueList").Value) Then
                'strings
                Me.txtFieldValue.Text = u.StripHTML(u.OverrideNull(Me.Fields("ValueList").Value, ""), False, True)
            End If
            ' Types 12 and 5 both pass through u.StripHTML with the same two flags. For type 12,
            ' the IsDBNull test already skips a null ValueList before OverrideNull is reached.
            If Me.Fields("DisplayType").Value = 5 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                'strings
                Me.txtFieldValue.Text = u.StripHTML(Me.Fields("FieldValue").Value, False, True)
            End If
        End If
    End Sub

End Class
End Namespace
