' A base ActiveReports report that gives derived reports a shared look: fonts, margins, a header
' block with logo, titles, conditions and rule lines, and a footer with page numbers, print date
' and user. Derived code sets the public fields first and then calls setLayout. setLayout walks
' every section, styles each control by section type and Tag, and then stacks the generated header
' controls downward using a running top offset. Control styles are edited as "property: value;"
' strings through addControlStyle and removeControlStyle. At run time, formatNumericControls
' renders the n, c, d and dp output formats on each section's Format event. For non-PDF exports,
' ReportStart also hooks hidePageHeaders so page footers are hidden and the page header shows only
' on page 1.
Imports System.Drawing
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports GALTEVIO.Framework.Reports.ReportRunManager

Namespace Reports
    Public Class ActiveReportBase
        Inherits ActiveReport
        ''' <summary>
        ''' Written as font-family into every label and text box that setLayout styles, and into
        ''' every footer control it builds; setSubReportFonts copies it from a parent.
        ''' </summary>
        Public reportFont As String = "Arial"
        ''' <summary>
        ''' Sizes become "&lt;n&gt;pt" style values. For EXCEL the main title gets titleFontSize+2,
        ''' so 12 gives 14pt. Otherwise the second title gets titleFontSize-2, so 12 gives 10pt.
        ''' </summary>
        Public titleFontSize As Long = 12
        Public conditionFontSize As Long = 10
        ''' <summary>
        ''' Replaces the section-based size on header controls whose Tag is "heading".
        ''' </summary>
        Public topLabelsFontSize As Long = 8
        Public groupFontSize As Long = 8
        Public detailFontSize As Long = 8
        Public subTotalFontSize As Long = 8
        Public grandTotalFontSize As Long = 8
        Public pageFooterFontSize As Long = 8
        ''' <summary>
        ''' Combined with rootPath through LogoPath; when empty, setLayout adds no logo and setLogo
        ''' hides the picture.
        ''' </summary>
        Public reportLogo As String = ""
        ''' <summary>
        ''' When not blank, shown in italics under the titles in a text box named txtConditions.
        ''' </summary>
        Public conditions As String = ""
        Public userName As String = ""
        ''' <summary>
        ''' datePrinted fills the footer date box; datePrintedOnly becomes the text of any text box
        ''' whose output format is "dp".
        ''' </summary>
        Public datePrinted As String = ""
        Public datePrintedOnly As String = ""
        Public rootPath As String = ""
        Public showFooterPageNbr As Boolean = True
        ''' <summary>
        ''' Replaces an OutputFormat of "d" both at layout time and again on every Format event.
        ''' </summary>
        Public shortDatePattern As String = ""
        ''' <summary>
        ''' Most branching depends on this value. PDF gets the logo, FormatNumber/FormatCurrency
        ''' text, and headers and footers on every page. Other types get raw values, hidden footers,
        ''' a header only on page 1, and no group header repeat.
        ''' </summary>
        Public reportExportType As exportType = exportType.PDF
        Public culture As Integer
        Public fontOverride As Boolean = False
        Public isWJApp As Boolean = False
        ''' <summary>
        ''' Derived reports can set this False so setLayout adds no logo image.
        ''' </summary>
        Protected showLogo As Boolean = True
        ''' <summary>
        ''' setLayout has a ByRef parameter with the same name, which shadows this field inside that
        ''' method.
        ''' </summary>
        Protected logoSection As Object
        ''' <summary>
        ''' Set by setLayout only when a non-blank title is given, so derived code can reach the
        ''' generated title boxes; otherwise it stays Nothing.
        ''' </summary>
        Protected ctlTitleLabel As TextBox
        Protected ctlTitleLabel2 As TextBox
        Protected u As New Utilities
        ''' <summary>
        ''' Keyed by control Name. These controls are shifted down below the title block but kept
        ''' above the heavy rule line.
        ''' </summary>
        Private headerControlsAboveLine As New Hashtable

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Called from ReportStart with Me for non-PDF export. Calling it twice attaches
        ''' hidePageHeaders twice to the same sections.
        ''' </summary>
        Protected Sub addPageHeaderFooterEventHandlers(Optional ByVal rpt As ActiveReport = Nothing)
            If rpt Is Nothing Then rpt = Me

            For Each sctn As DataDynamics.ActiveReports.Section In rpt.Sections
                If sctn.Type = SectionType.PageHeader Or sctn.Type = SectionType.PageFooter Then
                    AddHandler sctn.Format, AddressOf hidePageHeaders
                End If
                ' For non-PDF export, group headers stop repeating on new pages.
                If reportExportType <> exportType.PDF And sctn.Type = SectionType.GroupHeader Then
                    ' The assignment narrows Section to GroupHeader through late conversion; the
                    ' SectionType check above ensures the cast holds.
                    Dim grpSection As DataDynamics.ActiveReports.GroupHeader = sctn
                    grpSection.RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.None
                End If
            Next
        End Sub

        ''' <summary>
        ''' Handles the Format event of page headers and footers. For PDF it returns at once, so
        ''' every page keeps both sections. Otherwise the footer is always hidden and the header
        ''' only prints on page 1; for example, the page 3 header gets Visible = False.
        ''' </summary>
        Protected Sub hidePageHeaders(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim sctn As DataDynamics.ActiveReports.Section = sender

            If reportExportType = exportType.PDF Then Exit Sub

            Select Case sctn.Type
                Case SectionType.PageFooter
                    sctn.Visible = False
                Case SectionType.PageHeader
                    If PageNumber > 1 Then sctn.Visible = False
            End Select
        End Sub

        ''' <summary>
        ''' Does the same hookup that setLayout does for every section, so calling both attaches
        ''' formatNumericControls twice.
        ''' </summary>
        Public Sub addNumericControlEventHandlers(Optional ByVal rpt As ActiveReport = Nothing)
            If rpt Is Nothing Then rpt = Me
            For Each sctn As DataDynamics.ActiveReports.Section In rpt.Sections
                AddHandler sctn.Format, AddressOf formatNumericControls
            Next
        End Sub

        ''' <summary>
        ''' rpt defaults to Me. logoSection here is the parameter, not the field; when it is
        ''' Nothing, the first page header found is used. A page header or a passed section is
        ''' required, because every step after the section scan adds controls to logoSection.
        ''' Alignment codes: 1 left, 2 right, 3 center, anything else left. Header elements are
        ''' stacked with nextPrCtlTop, a running offset in report units that grows by each element's
        ''' height plus a small gap.
        ''' </summary>
        Protected Overridable Sub setLayout(Optional ByRef rpt As ActiveReport = Nothing,
                                            Optional ByVal titleLabel As String = "",
                                            Optional ByVal titleAlign As Short = 1,
                                            Optional ByVal title2Label As String = "",
                                            Optional ByVal title2Align As Short = 1,
                                            Optional ByRef logoSection As Object = Nothing)
            Dim grpHeader As DataDynamics.ActiveReports.GroupHeader
            Dim pgFooter As DataDynamics.ActiveReports.PageFooter
            Dim ctl As Object
            Dim lineBreak As DataDynamics.ActiveReports.Line
            Dim nonClientTags As New Collections.Hashtable
            Dim clientDetailControls As New Collections.Hashtable
            Dim b As Border
            Dim nextPrCtlTop As Single = 0.0
            Dim createParent As Boolean = rpt Is Nothing

            If createParent Then rpt = Me

            ' Half-unit margins on all four sides; PrintWidth, used below for full-width controls,
            ' is set separately.
            With rpt.PageSettings.Margins
                .Left = 0.5
                .Right = 0.5
                .Top = 0.5
                .Bottom = 0.5
            End With

            For Each sctn As DataDynamics.ActiveReports.Section In rpt.Sections
                AddHandler sctn.Format, AddressOf formatNumericControls

                ' True for group header, group footer and report footer sections, whose untagged
                ' labels and text boxes are made bold.
                Dim isGrpNoDtl = False
                Dim fontSize2Apply As Long = detailFontSize

                If TypeOf sctn Is DataDynamics.ActiveReports.PageHeader Then
                    ' Only the first page header is taken; later page headers are just set to
                    ' CanGrow.
                    If logoSection Is Nothing Then logoSection = sctn
                    sctn.CanGrow = True
                End If
                If TypeOf sctn Is DataDynamics.ActiveReports.GroupHeader Then
                    isGrpNoDtl = True
                    fontSize2Apply = groupFontSize
                    grpHeader = sctn
                    ' Keeps each group header on the same page as its first detail row.
                    grpHeader.GroupKeepTogether = GroupKeepTogether.FirstDetail
                End If
                If TypeOf sctn Is DataDynamics.ActiveReports.Detail Then
                    fontSize2Apply = detailFontSize
                End If
                If TypeOf sctn Is DataDynamics.ActiveReports.GroupFooter Then
                    isGrpNoDtl = True
                    fontSize2Apply = subTotalFontSize
                End If
                If TypeOf sctn Is DataDynamics.ActiveReports.PageFooter Then
                    pgFooter = sctn
                    fontSize2Apply = pageFooterFontSize
                End If
                If TypeOf sctn Is DataDynamics.ActiveReports.ReportFooter Then
                    isGrpNoDtl = True
                    fontSize2Apply = grandTotalFontSize
                End If

                For Each ctl In sctn.Controls
                    If TypeOf ctl Is Label Or TypeOf ctl Is TextBox Then
                        addControlStyle(ctl, "font-family", reportFont)
                        'When control's Tag property contains text then don't apply fonts and bold. User wants to handle all font attributes
                        If (u.OverrideBlank(ctl.Tag)).Length = 0 Then
                            addControlStyle(ctl, "font-size", fontSize2Apply.ToString & "pt")
                            If isGrpNoDtl Then addControlStyle(ctl, "font-weight", "bold")
                        Else
                            If u.OverrideBlank(ctl.Tag).ToLower = "heading" Then
                                ' Hashtable.Add throws on a duplicate key, so tagged controls need
                                ' distinct Names across all sections.
                                nonClientTags.Add(ctl.Name, ctl)
                            End If
                            If u.OverrideBlank(ctl.Tag).ToLower = "detail" Then
                                clientDetailControls.Add(ctl.Name, ctl)
                            End If
                        End If

                        If TypeOf ctl Is TextBox Then
                            If ctl.OutputFormat = "d" Then ctl.OutputFormat = shortDatePattern
                        End If
                    End If

                    ' Checked for any control type, not only labels and text boxes, so Line
                    ' controls can be marked too.
                    If u.OverrideBlank(ctl.Tag).ToLower = "aboveheadingline" Then
                        addHeaderControlAboveLine(ctl)
                    End If
                Next
            Next

            ' The logo is added only for PDF export with showLogo set and a logo file that exists.
            If showLogo And reportExportType = exportType.PDF Then
                If reportLogo.Length > 0 Then
                    Dim imageFile = u.LogoPath(rootPath, reportLogo)
                    If u.FileExists(imageFile) Then
                        Dim logoHt As Single
                        Dim img As New Picture
                        With img
                            .Name = "imgLogo"
                            Try
                                Dim bytes() As Byte
                                ' The image is loaded from an in-memory copy of the file. The
                                ' MemoryStream is left open, which Image.FromStream needs for the
                                ' image's lifetime.
                                bytes = IO.File.ReadAllBytes(imageFile)
                                Dim stream As New System.IO.MemoryStream(bytes)
                                .Image = Drawing.Image.FromStream(stream)
                                .Visible = True
                                .PictureAlignment = PictureAlignment.TopLeft
                                .Top = 0
                                .Left = 0
                                ' Converts pixels to inches through the image DPI; for example,
                                ' 150 px at 96 dpi gives about 1.56.
                                .Height = .Image.Height / .Image.VerticalResolution
                                logoHt = .Height
                                ' Spans the full print width; Clip crops a wider image instead of
                                ' scaling it.
                                .Width = rpt.PrintWidth
                                .SizeMode = SizeModes.Clip
                            Catch ex As Exception
                                .Visible = False
                                .Height = 0
                                logoHt = 0
                            End Try
                        End With
                        logoSection.Controls.Add(img)
                        logoSection.Height += logoHt
                        ' The first title starts 0.05 below the logo.
                        nextPrCtlTop = logoHt + 0.05
                    End If
                End If
            End If

            'Create title labels
            If u.OverrideBlank(titleLabel).Length > 0 Then
                ctlTitleLabel = New TextBox

                If reportExportType = exportType.EXCEL Then
                    addControlStyle(ctlTitleLabel, "font-size", (titleFontSize + 2).ToString & "pt")
                Else
                    addControlStyle(ctlTitleLabel, "font-size", titleFontSize.ToString & "pt")
                End If

                addControlStyle(ctlTitleLabel, "font-weight", "bold")
                addControlStyle(ctlTitleLabel, "font-family", reportFont)
                With ctlTitleLabel
                    .Name = "lblTitle"
                    .Left = 0
                    .Top = nextPrCtlTop
                    .Width = rpt.PrintWidth
                    .Text = titleLabel
                    .CanGrow = True
                    .ForeColor = Color.Black
                    ' Same alignment codes as the title2Align handling below.
                    Select Case titleAlign
                        Case 1
                            .Alignment = TextAlignment.Left
                        Case 2
                            .Alignment = TextAlignment.Right
                        Case 3
                            .Alignment = TextAlignment.Center
                        Case Else
                            .Alignment = TextAlignment.Left
                    End Select
                End With
                logoSection.Controls.Add(ctlTitleLabel)
                ' The offset uses the box's design height; CanGrow may make it taller at run time
                ' without moving the boxes below it.
                nextPrCtlTop += ctlTitleLabel.Height + 0.05
            End If

            If u.OverrideBlank(title2Label).Length > 0 Then
                ctlTitleLabel2 = New TextBox

                ' For EXCEL the second title is titleFontSize and not bold. Otherwise it is two
                ' points smaller and bold: 12 gives 10pt.
                If reportExportType = exportType.EXCEL Then
                    addControlStyle(ctlTitleLabel2, "font-size", titleFontSize.ToString & "pt")
                Else
                    addControlStyle(ctlTitleLabel2, "font-size", (titleFontSize - 2).ToString & "pt")
                    addControlStyle(ctlTitleLabel2, "font-weight", "bold")
                End If

                addControlStyle(ctlTitleLabel2, "font-family", reportFont)
                With ctlTitleLabel2
                    .Name = "lblTitle2"
                    .Left = 0
                    .Top = nextPrCtlTop
                    .Width = rpt.PrintWidth
                    .Text = title2Label
                    .CanGrow = True
                    .ForeColor = Color.Black
                    Select Case title2Align
                        Case 1
                            .Alignment = TextAlignment.Left
                        Case 2
                            .Alignment = TextAlignment.Right
                        Case 3
                            .Alignment = TextAlignment.Center
                        Case Else
                            .Alignment = TextAlignment.Left
                    End Select
                End With
                logoSection.Controls.Add(ctlTitleLabel2)
                nextPrCtlTop += ctlTitleLabel2.Height + 0.05
            End If

            'Create report criteria label
            If u.OverrideBlank(conditions).Length > 0 Then
                Dim ctlConditionLabel As New TextBox
                addControlStyle(ctlConditionLabel, "font-size", conditionFontSize.ToString & "pt")
                addControlStyle(ctlConditionLabel, "font-style", "italic")
                addControlStyle(ctlConditionLabel, "font-family", reportFont)
                With ctlConditionLabel
                    .Name = "txtConditions"
                    .Alignment = TextAlignment.Left
                    .Left = 0
                    .Top = nextPrCtlTop
                    .Width = rpt.PrintWidth
                    .Text = conditions
                    .CanGrow = True
                    .ForeColor = Color.Black
                End With
                logoSection.Controls.Add(ctlConditionLabel)
                ' The gap after the conditions is 0.1, double the gap used after the titles.
                nextPrCtlTop += ctlConditionLabel.Height + 0.1
            End If

            ' Tracks the lowest bottom edge among above-line controls, starting from the bottom of
            ' the title block.
            Dim lstHdrCtrlBottom As Single = nextPrCtlTop

            For Each Item As DictionaryEntry In headerControlsAboveLine
                ctl = Item.Value
                ' Design positions become offsets below the title block: a control at Top 0.2 with
                ' nextPrCtlTop 1.0 moves to 1.2. Lines are also moved through their Y1 and Y2
                ' endpoints.
                ctl.Top += nextPrCtlTop

                If TypeOf (ctl) Is Line Then
                    ctl.Y1 += nextPrCtlTop
                    ctl.Y2 += nextPrCtlTop
                End If

                If ctl.Top + ctl.Height > lstHdrCtrlBottom Then
                    lstHdrCtrlBottom = ctl.Top + ctl.Height
                End If
            Next

            If headerControlsAboveLine.Count > 0 Then
                ' The heavy rule goes 0.1 below the lowest above-line control; with none, it sits
                ' right at nextPrCtlTop.
                nextPrCtlTop = lstHdrCtrlBottom + 0.1
            End If

            lineBreak = New Line
            With lineBreak
                .LineWeight = 3
                .Top = nextPrCtlTop
                .Left = 0
                .Width = rpt.PrintWidth
            End With
            logoSection.Controls.Add(lineBreak)

            ' Starts at the section height and drops to the highest top among design-time
            ' controls. Generated titles, logo, conditions and above-line controls are skipped.
            ' The new rule line is not skipped, so the result never exceeds nextPrCtlTop.
            Dim logoHdrSectionHt As Single = logoSection.Height

            For Each ctl In logoSection.Controls
                If u.OverrideBlank(ctl.Name) <> "imgLogo" And
                    u.OverrideBlank(ctl.Name) <> "lblTitle" And
                    u.OverrideBlank(ctl.Name) <> "lblTitle2" And
                    u.OverrideBlank(ctl.Name) <> "txtConditions" Then

                    If Not headerControlsAboveLine.Contains(ctl.Name) Then
                        If ctl.Top < logoHdrSectionHt Then
                            logoHdrSectionHt = ctl.Top
                        End If
                    End If
                End If
            Next

            'push non-controls below line at beginning
            For Each ctl In logoSection.Controls
                ' Every remaining control above the rule moves down by the same amount, so the
                ' topmost lands on the rule. For example, with nextPrCtlTop 1.3 and the topmost
                ' control at 0, a control at 0.2 moves to 1.5. Controls already at or below 1.3
                ' stay put.
                If u.OverrideBlank(ctl.Name) <> "imgLogo" And
                    u.OverrideBlank(ctl.Name) <> "lblTitle" And
                    u.OverrideBlank(ctl.Name) <> "lblTitle2" And
                    u.OverrideBlank(ctl.Name) <> "txtConditions" Then

                    If Not headerControlsAboveLine.Contains(ctl.Name) Then
                        If ctl.Top < nextPrCtlTop Then
                            ctl.Top += (nextPrCtlTop - logoHdrSectionHt)
                        End If
                    End If
                End If
            Next
            ' The section height is first taken to the rule, then extended by heading controls
            ' below it.
            Dim logoSectionHeight As Single = nextPrCtlTop

            ' Heading controls come from every section, so each Top is measured in its own
            ' section. They lose their borders, take topLabelsFontSize, and push the height down
            ' to the lowest heading bottom. A thin rule is drawn there.
            If nonClientTags.Count > 0 Then
                For Each Item As DictionaryEntry In nonClientTags
                    ctl = Item.Value
                    If ctl.Top + ctl.Height > logoSectionHeight Then
                        logoSectionHeight = ctl.Top + ctl.Height
                    End If
                    b = ctl.Border
                    With b
                        .TopStyle = BorderLineStyle.None
                        .BottomStyle = BorderLineStyle.None
                        .LeftStyle = BorderLineStyle.None
                        .RightStyle = BorderLineStyle.None
                    End With
                    addControlStyle(ctl, "font-size", topLabelsFontSize.ToString + "pt")
                Next


                lineBreak = New Line
                With lineBreak
                    .LineWeight = 1
                    .Top = logoSectionHeight
                    .Left = 0
                    .Width = rpt.PrintWidth
                End With
                logoSection.Controls.Add(lineBreak)
            End If

            logoSectionHeight += 0.1
            ' This assignment replaces the height set when the logo was added, adding 0.1 of
            ' padding.
            logoSection.Height = logoSectionHeight

            ' Detail-tagged controls lose their borders and get detailFontSize, keeping any other
            ' styling they already had.
            If clientDetailControls.Count > 0 Then
                For Each Item As DictionaryEntry In clientDetailControls
                    ctl = Item.Value
                    b = ctl.Border
                    With b
                        .TopStyle = BorderLineStyle.None
                        .BottomStyle = BorderLineStyle.None
                        .LeftStyle = BorderLineStyle.None
                        .RightStyle = BorderLineStyle.None
                    End With
                    addControlStyle(ctl, "font-size", detailFontSize.ToString + "pt")
                Next
            End If

            ' Runs only when the report has a page footer. Every control in logoSection, including
            ' the generated ones, first moves down 0.1.
            If Not pgFooter Is Nothing Then
                For Each ctl In logoSection.Controls
                    ctl.Top += 0.1
                Next
                ' Fixed 0.2 footer with a heavy rule along its top edge.
                pgFooter.Height = 0.2
                lineBreak = New Line
                With lineBreak
                    .LineWeight = 3
                    .Top = 0
                    .Left = 0
                    .Width = rpt.PrintWidth
                End With
                pgFooter.Controls.Add(lineBreak)
                ' Builds "Page: n of total" as four chained controls, starting 1.5 left of the
                ' page center. With PrintWidth 7.5 they span 2.25–2.7, 2.7–3.05, 3.05–3.3 and
                ' 3.3–4.24.
                If showFooterPageNbr Then
                    Dim pgi As New Label
                    With pgi
                        addControlStyle(pgi, "font-family", reportFont)
                        addControlStyle(pgi, "font-size", pageFooterFontSize.ToString & "pt")
                        .Alignment = TextAlignment.Center
                        .Text = "Page:"
                        .Left = ((rpt.PrintWidth) / 2) - 1.5
                        .Width = 0.45
                        .Top = 0.03
                        .ForeColor = Color.Black
                    End With
                    pgFooter.Controls.Add(pgi)

                    Dim pg As New TextBox
                    With pg
                        addControlStyle(pg, "font-family", reportFont)
                        addControlStyle(pg, "font-size", pageFooterFontSize.ToString & "pt")
                        .Alignment = TextAlignment.Center
                        .Left = pgi.Left + pgi.Width
                        .Width = 0.35
                        .Top = 0.03
                        ' An ActiveReports PageCount summary running over All shows the current
                        ' page number.
                        .SummaryFunc = SummaryFunc.Sum
                        .SummaryRunning = SummaryRunning.All
                        .SummaryType = SummaryType.PageCount
                        .ForeColor = Color.Black
                    End With
                    pgFooter.Controls.Add(pg)

                    pgi = New Label
                    With pgi
                        addControlStyle(pgi, "font-family", reportFont)
                        addControlStyle(pgi, "font-size", pageFooterFontSize.ToString & "pt")
                        .Text = "of"
                        .Left = pg.Left + pg.Width
                        .Width = 0.25
                        .Top = 0.03
                        .ForeColor = Color.Black
                    End With
                    pgFooter.Controls.Add(pgi)

                    pg = New TextBox
                    With pg
                        addControlStyle(pg, "font-family", reportFont)
                        addControlStyle(pg, "font-size", pageFooterFontSize.ToString & "pt")
                        .Left = pgi.Left + pgi.Width
                        .Width = 0.94
                        .Top = 0.03
                        .SummaryFunc = SummaryFunc.Sum
                        ' With SummaryRunning.None, the PageCount summary gives the total number
                        ' of pages.
                        .SummaryRunning = SummaryRunning.None
                        .SummaryType = SummaryType.PageCount
                        .ForeColor = Color.Black
                    End With
                    pgFooter.Controls.Add(pg)
                End If

                Dim pgDate As New TextBox
                With pgDate
                    addControlStyle(pgDate, "font-family", reportFont)
                    addControlStyle(pgDate, "font-size", pageFooterFontSize.ToString & "pt")
                    .Alignment = TextAlignment.Center
                    ' The date box is 2.5 wide and ends 1.5 before the right edge, where the user
                    ' box sits flush right. With PrintWidth 7.5, the date spans 3.5–6.0 and the
                    ' user 6.0–7.5.
                    .Width = 2.5
                    .Left = rpt.PrintWidth - .Width - 1.5
                    .Top = 0.03
                    .Text = datePrinted
                    .ForeColor = Color.Black
                End With
                pgFooter.Controls.Add(pgDate)

                Dim pgUser As New TextBox
                With pgUser
                    addControlStyle(pgUser, "font-family", reportFont)
                    addControlStyle(pgUser, "font-size", pageFooterFontSize.ToString & "pt")
                    .Alignment = TextAlignment.Center
                    .Width = 1.5
                    .Left = rpt.PrintWidth - .Width
                    .Top = 0.03
                    .Text = "By: " & userName
                    .ForeColor = Color.Black
                End With
                pgFooter.Controls.Add(pgUser)
            End If
        End Sub
        'overload sub setLayout so not to break other existing code
        Protected Sub setLayout(ByVal titleLabel As String)
            ' Nothing for rpt means Me and its first page header; both alignments fall back to
            ' left and no second title or preset section is used.
            setLayout(Nothing, titleLabel)
        End Sub

        ''' <summary>
        ''' Turns "c" into "n" so formatNumericControls uses FormatNumber instead of FormatCurrency.
        ''' Only an exact lowercase "c" matches, so "c2" or "C" stays currency. Because rpt is
        ''' ByRef, a caller's Nothing variable comes back holding Me.
        ''' </summary>
        Public Sub removeCurrencyFormats(Optional ByRef rpt As ActiveReport = Nothing)
            If rpt Is Nothing Then rpt = Me
            Dim ctl As Object
            For Each sctn As DataDynamics.ActiveReports.Section In rpt.Sections
                For Each ctl In sctn.Controls
                    If TypeOf (ctl) Is TextBox Then
                        If ctl.OutputFormat = "c" Then
                            ctl.OutputFormat = "n"
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' The first control added under a Name wins. Controls must be registered before setLayout
        ''' runs to be placed above the heavy rule.
        ''' </summary>
        Protected Sub addHeaderControlAboveLine(ByVal ctl As Object)
            If Not headerControlsAboveLine.Contains(ctl.Name) Then
                headerControlsAboveLine.Add(ctl.Name, ctl)
            End If
        End Sub

        ''' <summary>
        ''' GLCompanyLogo replaces reportLogo only when reportLogo is already non-empty, and the
        ''' replacement stays in the field. A missing file or an empty reportLogo hides the picture
        ''' at zero height. This method has no Try, so an unreadable image file throws.
        ''' </summary>
        Protected Sub setLogo(ByVal img As Picture, Optional ByVal GLCompanyLogo As String = "")
            'if a multi company company logo is set, use it instead
            Dim imageFile As String

            If reportLogo.Length > 0 Then
                If GLCompanyLogo.Length > 0 Then
                    reportLogo = GLCompanyLogo
                End If

                If isWJApp Then
                    imageFile = u.LogoPath(rootPath, reportLogo)
                Else
                    imageFile = u.LogoPath(rootPath, reportLogo)
                End If

                If u.FileExists(imageFile) Then
                    With img
                        Dim bytes() As Byte
                        bytes = IO.File.ReadAllBytes(imageFile)
                        Dim stream As New System.IO.MemoryStream(bytes)
                        .Image = Drawing.Image.FromStream(stream)
                        .Visible = True
                        .SizeMode = SizeModes.Clip
                        .PictureAlignment = PictureAlignment.TopLeft
                    End With
                Else 'logo file not found.
                    With img
                        .Visible = False
                        .Height = 0
                    End With
                End If
            Else 'module logo property is blank
                With img
                    .Visible = False
                    .Height = 0
                End With
            End If
        End Sub

        ''' <summary>
        ''' Reads the parent's members through late binding, so the parent must expose every one of
        ''' them. Logo, export type, conditions and footer text are not copied.
        ''' </summary>
        Public Sub setSubReportFonts(ByVal parentReport As Object)
            With parentReport
                reportFont = .reportFont
                titleFontSize = .titleFontSize
                conditionFontSize = .conditionFontSize
                topLabelsFontSize = .topLabelsFontSize
                groupFontSize = .groupFontSize
                detailFontSize = .detailFontSize
                subTotalFontSize = .subTotalFontSize
                grandTotalFontSize = .grandTotalFontSize
                pageFooterFontSize = .pageFooterFontSize
                shortDatePattern = .shortDatePattern
            End With
        End Sub

        ''' <summary>
        ''' Works on any object with a string Style property through late binding; Nothing is
        ''' ignored.
        ''' </summary>
        Public Sub addControlStyle(ByRef ctl As Object, ByVal styleProperty As String, ByVal value As String)
            If ctl Is Nothing Then Exit Sub
            Dim s As String = ctl.Style

            addStyle(s, styleProperty, value)
            ctl.Style = s
        End Sub

        Public Sub removeControlStyle(ByRef ctl As Object, ByVal styleProperty As String)
            If ctl Is Nothing Then Exit Sub
            Dim s As String = ctl.Style

            removeStyle(s, styleProperty)
            ctl.Style = s
        End Sub

        ''' <summary>
        ''' Rebuilds the style string from "name: value" pairs, replacing the matching one or
        ''' appending it when absent. Entries without exactly one colon are dropped, and names match
        ''' case-sensitively. "font-size: 8pt; color: Red" with font-size 10pt gives "font-size:
        ''' 10pt; color: Red;". An empty style gives "font-size: 10pt;", because Split returns one
        ''' empty entry and the length-0 branch is not taken.
        ''' </summary>
        Private Sub addStyle(ByRef style As String, ByVal styleProperty As String, ByVal value As String)
            Dim arr() As String = style.Split(";")
            Dim buildStyle As String = ""
            Dim found As Boolean = False

            If arr.Length = 0 Then
                style = styleProperty & ": " & value & ";"
            Else
                For Each line As String In arr
                    Dim arrItem() As String = line.Split(":")

                    If arrItem.Length = 2 Then
                        Dim lhs As String = arrItem(0).Trim
                        Dim rhs As String = arrItem(1).Trim

                        If lhs = styleProperty Then
                            found = True
                            rhs = value
                        End If

                        buildStyle &= lhs & ": " & rhs & "; "
                    End If
                Next
                If found = False Then
                    buildStyle &= styleProperty & ": " & value & ";"
                End If
            End If
            style = buildStyle.Trim
        End Sub

        ''' <summary>
        ''' Uses the same parsing as addStyle, but leaves out the matching pair. "font-size: 8pt;
        ''' font-weight: bold" without font-weight gives "font-size: 8pt;".
        ''' </summary>
        Private Sub removeStyle(ByRef style As String, ByVal styleProperty As String)
            Dim arr() As String = style.Split(";")
            Dim buildStyle As String = ""
            Dim found As Boolean = False

            If arr.Length = 0 Then Exit Sub

            For Each line As String In arr
                Dim arrItem() As String = line.Split(":")

                If arrItem.Length = 2 Then
                    Dim lhs As String = arrItem(0).Trim
                    Dim rhs As String = arrItem(1).Trim

                    If lhs <> styleProperty Then
                        buildStyle &= lhs & ": " & rhs & "; "
                    End If
                End If
            Next

            style = buildStyle.Trim
        End Sub

        ''' <summary>
        ''' Arguments must not be Nothing, since ToString is called on each; DBNull becomes blank.
        ''' Blank address lines are skipped. The comma appears only when state or zip is non-blank,
        ''' and country goes untrimmed on its own line. For example, ("12 High St", "", "",
        ''' "Townsville", "ST", "12345") gives "12 High St", a line break, then "Townsville, ST
        ''' 12345".
        ''' </summary>
        Protected Function formatAddress(ByVal addr1 As Object, ByVal addr2 As Object, ByVal addr3 As Object, ByVal city As Object, ByVal state As Object, ByVal zip As Object, Optional ByVal country As Object = "") As String

            Dim buildAddress As String


            If Len(addr1.ToString.Trim) > 0 Then buildAddress = addr1.ToString.Trim & vbCrLf
            If Len(addr2.ToString.Trim) > 0 Then buildAddress &= addr2.ToString.Trim & vbCrLf
            If Len(addr3.ToString.Trim) > 0 Then buildAddress &= addr3.ToString.Trim & vbCrLf
            buildAddress &= city.ToString.Trim
            If Len(state.ToString.Trim & zip.ToString.Trim) > 0 Then buildAddress &= ", "
            buildAddress &= state.ToString.Trim & " " & zip.ToString.Trim
            If country.ToString.Length > 0 Then
                buildAddress &= vbCrLf & country
            End If
            Return buildAddress

        End Function

        ''' <summary>
        ''' Handles each section's Format event; sender is the section. Formats are compared in
        ''' lower case, and DBNull or non-numeric values are left as they are.
        ''' </summary>
        Protected Sub formatNumericControls(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ctl As Object
            Dim numFmt As String
            Dim numDecPl As Short

            For Each ctl In sender.Controls
                If TypeOf (ctl) Is TextBox Then
                    numFmt = u.OverrideBlank(ctl.OutputFormat).ToLower
                    If numFmt.Length > 0 Then
                        numDecPl = -1
                        'numeric format
                        If numFmt.Substring(0, 1) = "n" Then
                            If Not IsDBNull(ctl.Value) Then
                                If IsNumeric(ctl.Value) Then
                                    ' For non-PDF export, Text becomes the raw Value, so exported
                                    ' cells carry unformatted numbers.
                                    If reportExportType = exportType.PDF Then
                                        ' For "n2", the suffix "2" is the intended decimal count:
                                        ' 1234.5 prints as 1,234.50 under en-US settings. With
                                        ' plain "n", numDecPl stays -1, which FormatNumber treats
                                        ' as the regional default.
                                        If numFmt.Length > 1 Then numDecPl = u.OverrideBlank(numFmt.Substring(1), -1, "")
                                        ctl.Text = FormatNumber(ctl.Value, numDecPl)
                                    Else
                                        ctl.Text = ctl.Value
                                    End If
                                End If
                            End If
                        End If

                        'currency format
                        If numFmt.Substring(0, 1) = "c" Then
                            If Not IsDBNull(ctl.Value) Then
                                If IsNumeric(ctl.Value) Then
                                    If reportExportType = exportType.PDF Then
                                        If numFmt.Length > 1 Then numDecPl = u.OverrideBlank(numFmt.Substring(1), -1, "")
                                        ctl.Text = FormatCurrency(ctl.Value, numDecPl)
                                    Else
                                        ctl.Text = ctl.Value
                                    End If
                                End If
                            End If
                        End If

                        'date format
                        If numFmt = "d" Then
                            ctl.OutputFormat = shortDatePattern
                            ' Assigning Value to itself makes the new OutputFormat apply to the
                            ' displayed text.
                            ctl.Value = ctl.Value
                        End If

                        'date printed format
                        If numFmt = "dp" Then
                            ctl.Text = datePrintedOnly
                        End If
                    End If
                End If
            Next
        End Sub

        Private Sub ActiveReportBase_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
            ' PDF output skips this hookup, so its page headers and footers print on every page.
            If reportExportType <> exportType.PDF Then addPageHeaderFooterEventHandlers(Me)
        End Sub
    End Class

End Namespace
