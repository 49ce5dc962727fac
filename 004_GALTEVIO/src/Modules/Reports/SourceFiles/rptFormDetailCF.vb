' Prints one row per record, with the Caption field in a left column and the FieldValue field in a
' right column. InitializeComponent builds the page, detail and footer sections and attaches an
' OleDB source whose connection string and SQL are empty, so the caller must set the data before
' running. For each row, Detail_Format reads the numeric DisplayType and then either shades the
' row or rewrites the value text for that type. Rows of any other type print the bound value
' unchanged.
Imports System.Drawing
Imports System.Globalization
Imports GrapeCity.ActiveReports

Namespace Modules.Reports.SourceFiles
''' <summary>
''' Detail report that prints one caption and value row per form field, with the value text
''' reformatted by its DisplayType.
''' </summary>
Public Class rptFormDetailCF
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' Helper whose StripHTML and OverrideNull calls are used by Detail_Format.
    ''' </summary>
    Dim u As New GALTEVIO.Framework.Utilities()

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to FieldValue at the same spot as txtFieldValue, but Detail_Format hides it on every
    ''' row, so only the plain text box shows.
    ''' </summary>
    Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Private txtFieldValue As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptFormDetailCF))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCaption, Me.txtFieldValue, Me.rtfFieldValue})
        Me.Detail.Height = 0.2229168!
        Me.Detail.Name = "Detail"
        '
        'txtCaption
        '
        Me.txtCaption.CanShrink = True
        Me.txtCaption.DataField = "Caption"
        Me.txtCaption.Height = 0.15625!
        Me.txtCaption.Left = 0.0!
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Style = "font-size: 8pt; font-weight: normal"
        Me.txtCaption.Text = "Caption"
        Me.txtCaption.Top = 0.015625!
        Me.txtCaption.Width = 1.5!
        '
        'txtFieldValue
        '
        Me.txtFieldValue.CanShrink = True
        Me.txtFieldValue.DataField = "FieldValue"
        Me.txtFieldValue.Height = 0.15625!
        Me.txtFieldValue.Left = 1.5!
        Me.txtFieldValue.Name = "txtFieldValue"
        Me.txtFieldValue.OutputFormat = resources.GetString("txtFieldValue.OutputFormat")
        Me.txtFieldValue.Style = "font-size: 8pt"
        Me.txtFieldValue.Text = "FieldValue"
        Me.txtFieldValue.Top = 0.016!
        Me.txtFieldValue.Width = 5.520833!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rtfFieldValue
        '
        Me.rtfFieldValue.AutoReplaceFields = True
        Me.rtfFieldValue.DataField = "FieldValue"
        Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtfFieldValue.Height = 0.156!
        Me.rtfFieldValue.Left = 1.5!
        Me.rtfFieldValue.Name = "rtfFieldValue"
        Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
        Me.rtfFieldValue.Top = 0.016!
        Me.rtfFieldValue.Visible = False
        Me.rtfFieldValue.Width = 5.521!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: b" & _
            "old; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Reset on every row, because the Detail section is reused and settings from the previous
        ' row would otherwise carry over.
        rtfFieldValue.Visible = False
        txtFieldValue.Visible = True

        ' DisplayType == Static text
        If Me.Fields("DisplayType").Value = 8 Then
            ' The gray fill persists into later rows, so the Else branch below must set white
            ' again.
            Me.Detail.BackColor = Color.LightGray
            ' Spans both the caption and value columns (1.5 + 5.52) so the heading fills the row.
            txtCaption.Width = 7.0
        Else
            Me.Detail.BackColor = Color.White
            ' Restores the normal caption column after a wider static text row.
            txtCaption.Width = 1.5

            ' DisplayType == Date
            If Me.Fields("DisplayType").Value = 3 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                Try
                    ' Stored dates are parsed as US English (LCID 1033) and shown in the viewer's
                    ' short date pattern. If parsing fails, the raw value is shown.
                    txtFieldValue.Text = Format(DateTime.Parse(Me.Fields("FieldValue").Value, New CultureInfo(1033)), CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                Catch
                    txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If

            ' DisplayType == Multi list
            If Me.Fields("DisplayType").Value = 10 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                Try
                    ' Example: "a,b" becomes "a, b".
                    txtFieldValue.Text = Replace(Me.Fields("FieldValue").Value, ",", ", ")
                Catch
                    txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If

            ' DisplayType == Check box list
            If Me.Fields("DisplayType").Value = 13 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                Try
                    ' Example: "a|b" becomes "a, b".
                    txtFieldValue.Text = Replace(Me.Fields("FieldValue").Value, "|", ", ")
                Catch
                    txtFieldValue.Text = Me.Fields("FieldValue").Value
                End Try
            End If

            ' DisplayType == check box with option list
            If Me.Fields("DisplayType").Value = 12 And Not IsDBNull(Me.Fields("ValueList").Value) Then
                ' This type shows ValueList, not FieldValue.
                txtFieldValue.Text = u.StripHTML(u.OverrideNull(Me.Fields("ValueList").Value, ""), False, True)
            End If

            ' DisplayType == HTML
            If Me.Fields("DisplayType").Value = 5 And Not IsDBNull(Me.Fields("FieldValue").Value) Then
                ' FieldValue is passed to StripHTML directly, and the IsDBNull test above keeps
                ' nulls out.
                txtFieldValue.Text = u.StripHTML(Me.Fields("FieldValue").Value, False, True)
            End If

        End If


    End Sub

    ''' <summary>
    ''' PageStart and ReportStart have empty handlers. All per-row logic lives in Detail_Format.
    ''' </summary>
    Private Sub rptFormDetailCF_PageStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PageStart


    End Sub

    Private Sub rptFormDetailCF_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart


    End Sub
End Class
End Namespace
