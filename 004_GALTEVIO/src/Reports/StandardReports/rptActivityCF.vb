' Lays out one caption and value line per record on a letter-size page whose header and footer
' have zero height. The constructor builds the controls, then calls loadLanguage from the base
' class. For each record, Detail1_Format reads the FieldValue, DisplayType and DecimalPlaces
' fields to decide whether the row shows, how the caption looks and what text the value box gets.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Html
Namespace Reports.StandardReports
Partial Public Class rptActivityCF
Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  ''' <summary>
  ''' The report holds nothing of its own to release, so disposal goes straight to the base report.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
    End If
    MyBase.Dispose(disposing)
  End Sub

#Region " ActiveReports Designer generated code "

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptActivityCF))
    Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
    Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
    Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'PageHeader1
    '
    Me.PageHeader1.CanShrink = True
    Me.PageHeader1.Height = 0.0!
    Me.PageHeader1.Name = "PageHeader1"
    '
    'Detail1
    '
    Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2, Me.rtfFieldValue})
    Me.Detail1.Height = 0.1750003!
    Me.Detail1.KeepTogether = True
    Me.Detail1.Name = "Detail1"
    '
    'TextBox1
    '
    Me.TextBox1.CanShrink = True
    Me.TextBox1.DataField = "Caption"
    Me.TextBox1.Height = 0.17!
    Me.TextBox1.Left = 0.0!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "font-size: 8.25pt; ddo-char-set: 0"
    Me.TextBox1.Text = Nothing
    Me.TextBox1.Top = 0.0!
    Me.TextBox1.Width = 1.0!
    '
    'TextBox2
    '
    Me.TextBox2.CanShrink = True
    Me.TextBox2.DataField = "FieldValue"
    Me.TextBox2.Height = 0.17!
    Me.TextBox2.Left = 1.052!
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Style = "font-size: 8.25pt; ddo-char-set: 0"
    Me.TextBox2.Text = Nothing
    Me.TextBox2.Top = 0.0!
    Me.TextBox2.Width = 6.312!
    '
    'PageFooter1
    '
    Me.PageFooter1.Height = 0.0!
    Me.PageFooter1.Name = "PageFooter1"
    '
    'rtfFieldValue
    '
    Me.rtfFieldValue.AutoReplaceFields = True
    Me.rtfFieldValue.DataField = "FieldValue"
    Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
    Me.rtfFieldValue.Height = 0.17!
    Me.rtfFieldValue.Left = 1.052!
    Me.rtfFieldValue.Name = "rtfFieldValue"
    Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
    Me.rtfFieldValue.Top = 0.0!
    Me.rtfFieldValue.Visible = False
    Me.rtfFieldValue.Width = 6.312!
    '
    'rptActivityCF
    '
    Me.MasterReport = False
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.46875!
    Me.Sections.Add(Me.PageHeader1)
    Me.Sections.Add(Me.Detail1)
    Me.Sections.Add(Me.PageFooter1)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" & _
                "l; font-size: 10pt; color: Black", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" & _
                "lic", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub
  Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
  Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
  Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox

#End Region
  Public Sub New()
    MyBase.New()
    '
    ' Required for ActiveReports Designer support
    '
    InitializeComponent()
    loadLanguage("{}")
  End Sub
  ''' <summary>
  ''' Runs for each record before it is laid out. Control settings carry over to later records, so
  ''' each branch resets visibility, colour and width instead of relying on the designer defaults.
  ''' </summary>
  Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
    ' A row shows only when OverrideBlank gives non-empty text for FieldValue. The inner
    ' OverrideNull check then chooses between formatted value text and empty text.
    If OverrideBlank(Me.Fields.Item("FieldValue").Value).Length > 0 Then
      Me.Detail1.Visible = True
      TextBox2.Visible = True
      rtfFieldValue.Visible = False
      ' Display type 8 rows are shaded and widened to 7 inches, close to the 7.47-inch print
      ' width, so the caption spans the row.
      If Me.Fields.Item("DisplayType").Value = 8 Then
        TextBox1.BackColor = Drawing.Color.LightGray
        TextBox1.Width = 7
      Else
        TextBox1.BackColor = Drawing.Color.White
        ' Width 1 puts back the designer width, which ends just before TextBox2 starts at 1.052
        ' inches.
        TextBox1.Width = 1
        If OverrideNull(Me.Fields.Item("FieldValue").Value).Length > 0 Then
          ' formatCF builds the display text from the raw value, using the row's DisplayType and
          ' DecimalPlaces.
          TextBox2.Text = formatCF(Me.Fields.Item("DisplayType").Value, Me.Fields.Item("FieldValue").Value, Me.Fields.Item("DecimalPlaces").Value)
        Else
          TextBox2.Text = ""
        End If
      End If
    Else
      ' Rows with a blank value are hidden, and zero height keeps them from leaving a gap.
      Me.Detail1.Visible = False
      Me.Detail1.Height = 0
    End If
  End Sub
End Class
End Namespace
