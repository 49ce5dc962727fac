' Prints one Gantt row per record: a label, an optional ID column, plan start and complete dates,
' and bar shapes drawn by a GANTTCore helper bound to this report. Callers set the public fields
' before the report runs. ReportStart copies those fields into the core, builds one set of bar
' controls in the detail section, shifts columns and sets hardLeft from their final positions
' before calling createHeaders. Each detail Format then packs the current record into a single
' object for core.createDetailLine and indents the label by the row's level.
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

  <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
  Public Class rptGANTT
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private WithEvents PageHeader1 As PageHeader
    Private WithEvents Detail1 As Detail
    Private WithEvents PageFooter1 As PageFooter
    Private WithEvents txtPlanComplete As TextBox
    Private WithEvents txtPlanStart As TextBox
    Private WithEvents txtLabelHeading As TextBox
    Private WithEvents txtLabel As TextBox
    Private WithEvents TextBox1 As TextBox
    Private WithEvents TextBox2 As TextBox
    Private WithEvents txtIDHeading As TextBox
    Private WithEvents txtID As TextBox
    Private WithEvents lblPage1 As Label
    Private WithEvents lblPage2 As TextBox
    Private WithEvents lblPage3 As Label
    Private WithEvents lblPage4 As TextBox
    Private WithEvents Picture1 As Picture

    Public reportTitle As String = ""
    Public labelHeading As String = ""
    ''' <summary>
    ''' The localized text is written into the header text box in ReportStart, replacing the
    ''' designer's fixed caption.
    ''' </summary>
    Public planStartHeading As String = localize("|35898|Plan Start|")
    Public planCompleteHeading As String = localize("|35899|Plan Complete|")
    Public startDate As DateTime
    Public endDate As DateTime
    ''' <summary>
    ''' Label inset per outline level; Detail1_Format multiplies it by the row's level, so level 0
    ''' gets no inset.
    ''' </summary>
    Public indentWidth As Single = 0.1
    Public majorScale As Array
    Public minorScale As Array
    Public showID As Boolean = False
    Public idHeading As String = ""
    ''' <summary>
    ''' Written once into the footer in ReportStart, so it must be set before the report runs.
    ''' </summary>
    Public currentPageCount As Long
    Public totalPageCount As Long
    ''' <summary>
    ''' Passed straight to core.UseExpandPrintWidth in ReportStart.
    ''' </summary>
    Public useExpandPrintWidth As Boolean = True
    Public zoomLevel As String = "Week"
    Public showWeekend As Integer = 1
    Public blockoutDays As Array

    Public glCompanyLogo As String = ""

    ''' <summary>
    ''' Field initializers run before the constructor body, so the core is created before
    ''' InitializeComponent has made any controls.
    ''' </summary>
    Private core As New GANTTCore(Me)
    ''' <summary>
    ''' Holds the designer width of txtLabel (2.437) as the base for every row's indent.
    ''' </summary>
    Private originalTxtLabelWidth As Single

    Public Sub New()
      MyBase.New()
      InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then
      End If
      MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGANTT))
      Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
      Me.txtLabelHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.txtIDHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
      Me.txtLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.txtID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.Picture1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
      Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
      Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
      Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
      Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
      DirectCast(Me.txtLabelHeading, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.txtIDHeading, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.txtLabel, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.txtID, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
      DirectCast(Me, System.ComponentModel.ISupportInitialize).BeginInit()
      '
      'PageHeader1
      '
      Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLabelHeading, Me.txtPlanComplete, Me.txtPlanStart, Me.txtIDHeading})
      Me.PageHeader1.Height = 0.344!
      Me.PageHeader1.Name = "PageHeader1"
      '
      'txtLabelHeading
      '
      Me.txtLabelHeading.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtLabelHeading.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtLabelHeading.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtLabelHeading.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtLabelHeading.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtLabelHeading.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtLabelHeading.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtLabelHeading.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtLabelHeading.Height = 0.167!
      Me.txtLabelHeading.Left = 0.0!
      Me.txtLabelHeading.Name = "txtLabelHeading"
      Me.txtLabelHeading.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
      Me.txtLabelHeading.Tag = "Heading"
      Me.txtLabelHeading.Text = Nothing
      Me.txtLabelHeading.Top = 0.17!
      Me.txtLabelHeading.Width = 2.437!
      '
      'txtPlanComplete
      '
      Me.txtPlanComplete.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanComplete.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanComplete.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanComplete.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanComplete.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanComplete.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanComplete.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanComplete.Height = 0.167!
      Me.txtPlanComplete.Left = 4.024!
      Me.txtPlanComplete.Name = "txtPlanComplete"
      Me.txtPlanComplete.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
      Me.txtPlanComplete.Tag = "Heading"
      Me.txtPlanComplete.Text = "Plan Complete"
      Me.txtPlanComplete.Top = 0.17!
      Me.txtPlanComplete.Width = 1.12!
      '
      'txtPlanStart
      '
      Me.txtPlanStart.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanStart.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanStart.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanStart.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtPlanStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtPlanStart.Height = 0.167!
      Me.txtPlanStart.Left = 3.197!
      Me.txtPlanStart.Name = "txtPlanStart"
      Me.txtPlanStart.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
      Me.txtPlanStart.Tag = "Heading"
      Me.txtPlanStart.Text = "Plan Start"
      Me.txtPlanStart.Top = 0.17!
      Me.txtPlanStart.Width = 0.8269998!
      '
      'txtIDHeading
      '
      Me.txtIDHeading.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtIDHeading.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtIDHeading.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtIDHeading.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtIDHeading.Height = 0.167!
      Me.txtIDHeading.Left = 2.437!
      Me.txtIDHeading.Name = "txtIDHeading"
      Me.txtIDHeading.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; d" &
    "do-char-set: 1"
      Me.txtIDHeading.Tag = "Heading"
      Me.txtIDHeading.Text = Nothing
      Me.txtIDHeading.Top = 0.17!
      Me.txtIDHeading.Width = 0.7599999!
      '
      'Detail1
      '
      Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLabel, Me.TextBox1, Me.TextBox2, Me.txtID, Me.Picture1})
      Me.Detail1.Height = 0.16!
      Me.Detail1.Name = "Detail1"
      '
      'txtLabel
      '
      Me.txtLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
      Me.txtLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtLabel.DataField = "label"
      Me.txtLabel.Height = 0.125!
      Me.txtLabel.Left = 0.0!
      Me.txtLabel.Name = "txtLabel"
      Me.txtLabel.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
      Me.txtLabel.Tag = "detail"
      Me.txtLabel.Text = Nothing
      Me.txtLabel.Top = 0.0!
      Me.txtLabel.Width = 2.437!
      '
      'TextBox1
      '
      Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
      Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.TextBox1.DataField = "start"
      Me.TextBox1.Height = 0.125!
      Me.TextBox1.Left = 3.197!
      Me.TextBox1.Name = "TextBox1"
      Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
      Me.TextBox1.Style = "font-size: 7pt; text-align: center; white-space: nowrap; ddo-char-set: 1; ddo-wrap" &
    "-mode: nowrap"
      Me.TextBox1.Tag = "detail"
      Me.TextBox1.Text = Nothing
      Me.TextBox1.Top = 0.0!
      Me.TextBox1.Width = 0.8269999!
      '
      'TextBox2
      '
      Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
      Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.TextBox2.DataField = "end"
      Me.TextBox2.Height = 0.125!
      Me.TextBox2.Left = 4.024!
      Me.TextBox2.Name = "TextBox2"
      Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
      Me.TextBox2.Style = "font-size: 7pt; text-align: center; white-space: nowrap; ddo-char-set: 1; ddo-wrap" &
    "-mode: nowrap"
      Me.TextBox2.Tag = "detail"
      Me.TextBox2.Text = Nothing
      Me.TextBox2.Top = 0.0!
      Me.TextBox2.Width = 1.120002!
      '
      'txtID
      '
      Me.txtID.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
      Me.txtID.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtID.DataField = "id"
      Me.txtID.Height = 0.125!
      Me.txtID.Left = 2.437!
      Me.txtID.Name = "txtID"
      Me.txtID.OutputFormat = resources.GetString("txtID.OutputFormat")
      Me.txtID.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
      Me.txtID.Tag = "detail"
      Me.txtID.Text = Nothing
      Me.txtID.Top = 0.0!
      Me.txtID.Width = 0.76!
      '
      'Picture1
      '
      Me.Picture1.Height = 0.125!
      Me.Picture1.Left = 5.416667!
      Me.Picture1.Name = "Picture1"
      Me.Picture1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
      Me.Picture1.Top = 0.0!
      Me.Picture1.Width = 0.2395833!
      '
      'PageFooter1
      '
      Me.PageFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage1, Me.lblPage2, Me.lblPage3, Me.lblPage4})
      Me.PageFooter1.Name = "PageFooter1"
      '
      'lblPage1
      '
      Me.lblPage1.Height = 0.125!
      Me.lblPage1.HyperLink = Nothing
      Me.lblPage1.Left = 3.197!
      Me.lblPage1.Name = "lblPage1"
      Me.lblPage1.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
      Me.lblPage1.Text = "Page:"
      Me.lblPage1.Top = 0.052!
      Me.lblPage1.Width = 0.4329998!
      '
      'lblPage2
      '
      Me.lblPage2.Height = 0.125!
      Me.lblPage2.Left = 3.722!
      Me.lblPage2.Name = "lblPage2"
      Me.lblPage2.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
      Me.lblPage2.Text = Nothing
      Me.lblPage2.Top = 0.052!
      Me.lblPage2.Width = 0.302!
      '
      'lblPage3
      '
      Me.lblPage3.Height = 0.125!
      Me.lblPage3.HyperLink = Nothing
      Me.lblPage3.Left = 4.267!
      Me.lblPage3.Name = "lblPage3"
      Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle"
      Me.lblPage3.Text = "of"
      Me.lblPage3.Top = 0.052!
      Me.lblPage3.Width = 0.27!
      '
      'lblPage4
      '
      Me.lblPage4.Height = 0.125!
      Me.lblPage4.Left = 4.776!
      Me.lblPage4.Name = "lblPage4"
      Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle"
      Me.lblPage4.Text = Nothing
      Me.lblPage4.Top = 0.052!
      Me.lblPage4.Width = 0.3120003!
      '
      'rptGANTT
      '
      Me.MasterReport = False
      Me.PageSettings.DefaultPaperSize = False
      Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
      Me.PageSettings.PaperHeight = 11.0!
      Me.PageSettings.PaperWidth = 8.5!
      Me.PrintWidth = 10.0!
      Me.Sections.Add(Me.PageHeader1)
      Me.Sections.Add(Me.Detail1)
      Me.Sections.Add(Me.PageFooter1)
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-si" &
            "ze: 10pt; color: Black; ddo-char-set: 204", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
      DirectCast(Me.txtLabelHeading, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.txtIDHeading, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.txtLabel, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.txtID, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
      DirectCast(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Returns the first percent bar made by core.createControls in ReportStart.
    ''' </summary>
    Private ReadOnly Property barPct As Shape
      Get
        Return core.getControl(Detail1, GANTTCore.controlType.PCT_BAR, 0)
      End Get
    End Property

    ''' <summary>
    ''' Index 0 is the only set, because ReportStart calls createControls with a count of 1.
    ''' </summary>
    Private ReadOnly Property barMain As Shape
      Get
        Return core.getControl(Detail1, GANTTCore.controlType.MAIN_BAR, 0)
      End Get
    End Property

    Private ReadOnly Property tailLeft As Shape
      Get
        Return core.getControl(Detail1, GANTTCore.controlType.LEFT_TAIL, 0)
      End Get
    End Property

    Private ReadOnly Property tailRight As Shape
      Get
        Return core.getControl(Detail1, GANTTCore.controlType.RIGHT_TAIL, 0)
      End Get
    End Property


    Private Sub rptGANTT_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

      ' Page numbers come from the lblPage text boxes in the footer instead.
      showFooterPageNbr = False

      core.UseExpandPrintWidth = useExpandPrintWidth
      core.showTodayLine = True

      ' Creates one set of bar controls, which matches the single row passed to createDetailLine.
      core.createControls(Detail1, 1)

      ' These values are copied into the core before createHeaders runs further down.
      core.startDate = Me.startDate
      core.endDate = Me.endDate
      core.majorScale = Me.majorScale
      core.minorScale = Me.minorScale
      core.blockoutDays = Me.blockoutDays
      txtLabelHeading.Text = labelHeading
      txtIDHeading.Text = idHeading
      txtPlanStart.Text = planStartHeading
      txtPlanComplete.Text = planCompleteHeading

      ' These are set only once, so every page shows the caller's numbers.
      lblPage2.Text = currentPageCount.ToString
      lblPage4.Text = totalPageCount.ToString

      ' Captured once, before any row changes it. Each detail row recomputes the label width from
      ' this value, so indents do not build up from row to row.
      originalTxtLabelWidth = txtLabel.Width

      ' Hiding the ID column shifts both date columns left by its width (0.76) so no gap is left.
      ' This must run before hardLeft is set: without the ID, hardLeft is 3.264 + 1.12 = 4.384
      ' instead of 5.144.
      If Not Me.showID Then
        txtIDHeading.Visible = False
        txtPlanStart.Left = txtPlanStart.Left - txtIDHeading.Width
        txtPlanComplete.Left = txtPlanComplete.Left - txtIDHeading.Width
        txtID.Visible = False
        TextBox1.Left = TextBox1.Left - txtID.Width
        TextBox2.Left = TextBox2.Left - txtID.Width
      End If

      ' With the ID column shown this is 4.024 + 1.12 = 5.144, the right edge of the Plan Complete
      ' column.
      core.hardLeft = txtPlanComplete.Left + txtPlanComplete.Width

      core.createHeaders(PageHeader1, Detail1)

      ' Called before setHeaderStyles, which then styles the page header.
      setLayout(Nothing, reportTitle, 1, "", 1, Nothing, glCompanyLogo)
      core.setHeaderStyles(PageHeader1)
    End Sub


    Protected Overridable Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

      ' Missing values get defaults, e.g. percComp becomes 0 and display becomes True. The start
      ' and end values are passed through unchanged.
      Dim fld As New ASObject()
      ' Reading by field name requires each of these names to exist in the data source, even when
      ' the value is null.
      fld("display") = OverrideNull(Fields("display").Value, True)
      fld("start") = Fields("start").Value
      fld("end") = Fields("end").Value
      fld("percComp") = OverrideNull(Fields("percComp").Value, 0L)
      fld("duration") = OverrideNull(Fields("duration").Value, 0L)
      fld("showSummaryTails") = OverrideNull(Fields("showSummaryTails").Value, False)
      fld("color") = OverrideNull(Fields("color").Value, 0L)
      fld("secondaryColor") = OverrideNull(Fields("secondaryColor").Value, 0L)
      fld("showPercentCompleteBar") = OverrideNull(Fields("showPercentCompleteBar").Value, True)
      ' Unlike the other fields, the default here is fractional (0.13) and a third argument is
      ' passed.
      fld("barHeight") = OverrideNull(Fields("barHeight").Value, 0.13, 2)

      ' Holds exactly one entry, which matches the single bar set created in ReportStart.
      Dim flds As New ArrayList()
      flds.Add(fld)

      ' The indent is applied only when the core reports that it drew the line.
      If core.createDetailLine(Detail1, flds.ToArray()) Then
        ' A missing level becomes 0, which gives a label at left 0 with its full original width.
        Dim level As Integer = CInt(OverrideNull(Fields("level").Value, 0L))
        ' A level 3 row with the default 0.1 is inset 0.3, giving a label width of 2.437 - 0.3 =
        ' 2.137. The label's right edge stays fixed.
        Dim inset As Single = level * indentWidth
        txtLabel.Left = inset
        txtLabel.Width = originalTxtLabelWidth - inset
      End If

    End Sub

  End Class

End Namespace
