' Gives ActiveReports section reports a shared house style and shared value formatting. setLayout
' walks every section once to set fonts from each control's Tag. It then stacks the logo, titles,
' conditions and rule lines in the page header and builds a footer with page numbers, print date
' and user. formatNumericControls is hooked to each section's Format event and turns bound values
' into text according to OutputFormat and the export type. The export type drives most branches:
' PDF keeps the logo, repeated headers and formatted numbers, while other exports hide repeated
' headers, stop wrapping and emit raw values. Translated text comes from strValues, which
' loadLanguage must fill before the report starts whenever langID is not EN.
Imports GrapeCity.ActiveReports
Imports System.IO
Imports System.Drawing

Namespace Reports.Framework
Public Class ActiveReportBase
    Inherits SectionReport

    ''' <summary>
    ''' Written as the font-family style of every label and text box that setLayout visits, and of
    ''' every control it creates.
    ''' </summary>
    Public reportFont As String = "Arial"
    ''' <summary>
    ''' Font sizes are in points and are turned into style text, so 12 becomes "font-size: 12pt".
    ''' setLayout picks one size per section type: group headers use groupFontSize, group footers
    ''' subTotalFontSize, report footers grandTotalFontSize, page footers pageFooterFontSize, and
    ''' every other section detailFontSize.
    ''' </summary>
    Public titleFontSize As Long = 12
    Public conditionFontSize As Long = 10
    Public topLabelsFontSize As Long = 8
    Public groupFontSize As Long = 8
    Public detailFontSize As Long = 8
    Public subTotalFontSize As Long = 8
    Public grandTotalFontSize As Long = 8
    Public pageFooterFontSize As Long = 8
    ''' <summary>
    ''' A logo file name that is resolved against rootPath. When it is empty, no logo is drawn by
    ''' setLayout or setLogo.
    ''' </summary>
    Public reportLogo As String = ""
    ''' <summary>
    ''' Shown in italics under the titles. Text longer than 500 characters is cut to 500 and
    ''' followed by "...".
    ''' </summary>
    Public conditions As String = ""
    Public userName As String = ""
    ''' <summary>
    ''' Footer text printed at the right of every page.
    ''' </summary>
    Public datePrinted As String = ""
    ''' <summary>
    ''' Text put into any text box whose OutputFormat is "dp" when that box is formatted.
    ''' </summary>
    Public datePrintedOnly As String = ""
    Public rootPath As String = ""
    Public showFooterPageNbr As Boolean = True
    ''' <summary>
    ''' Replaces the one-letter "d" output format, both in setLayout and at format time.
    ''' </summary>
    Public shortDatePattern As String = ""
    ''' <summary>
    ''' Decides the branches in setLayout, ReportStart, hidePageHeaders and formatNumericControls.
    ''' Only PDF gets the logo, formatted numbers and language replacement.
    ''' </summary>
    Public reportExportType As ReportRunManager.exportType = ReportRunManager.exportType.PDF
    Public culture As Integer = 1033
    ''' <summary>
    ''' While this is "EN", processLanguageReplacement and localize leave text unchanged.
    ''' </summary>
    Public langID As String = "EN"
    Public fontOverride As Boolean = False
    Public isWJApp As Boolean = False

    ''' <summary>
    ''' logoSection is declared here with no type, so it is an Object. Inside setLayout it is hidden
    ''' by the parameter of the same name, so setLayout never reads or writes this field.
    ''' </summary>
    Protected showLogo As Boolean = True, logoSection
    ''' <summary>
    ''' Set by setLayout only when a non-blank title or subtitle is passed. Otherwise they keep
    ''' their earlier value, which starts as Nothing.
    ''' </summary>
    Protected ctlTitleLabel, ctlTitleLabel2 As SectionReportModel.TextBox
    Protected m As New GALTEVIO.Framework.Utilities
    Protected _stringValueJSON As String = ""
    ''' <summary>
    ''' Deserialized language table. It is looked up by control name, or by "S_" plus a number, and
    ''' each entry is then indexed by langID.
    ''' </summary>
    Protected strValues As com.TheSilentGroup.Fluorine.ASObject
    ''' <summary>
    ''' Header controls keyed by Name that must stay above the thick heading line. Entries are never
    ''' removed, so they persist across setLayout calls.
    ''' </summary>
    Private headerControlsAboveLine As New Hashtable

    ''' <summary>
    ''' Hooks formatNumericControls to the Format event of every section. setLayout attaches the
    ''' same handler, so calling both makes it run twice for each Format.
    ''' </summary>
    Public Sub addNumericControlEventHandlers(Optional ByVal rpt As SectionReport = Nothing)
        If rpt Is Nothing Then
            rpt = Me
        End If
        Dim s As SectionReportModel.Section
        For Each s In rpt.Sections
            AddHandler s.Format, AddressOf Me.formatNumericControls
        Next
    End Sub
    ''' <summary>
    ''' Styles all existing controls, then builds the header stack in logoSection. The stack runs
    ''' from top to bottom: logo, title, subtitle, conditions, controls tagged aboveheadingline,
    ''' then a thick line, and a thin line under any "heading" controls. topLabelsYOffset carries
    ''' the running height of the stack. When no logoSection is passed, the first PageHeader found
    ''' is used, so the report must then have one. Finally it builds the page footer if the report
    ''' has one.
    ''' </summary>
    Protected Overridable Sub setLayout(Optional ByRef rpt As SectionReport = Nothing, Optional ByVal titleLabel As String = "", Optional ByVal titleAlign As Short = 1, Optional ByVal title2Label As String = "", Optional ByVal title2Align As Short = 1, Optional ByRef logoSection As Object = Nothing, Optional ByVal GLCompanyLogo As String = "")
        Dim ctl
        Dim borderControls As New Hashtable, topLabelControls As New Hashtable
        Dim bdr As Border
        Dim topLabelsYOffset As Single = 0, fntSize As Long, pageFooter As SectionReportModel.PageFooter = Nothing
        ' A non-empty company logo replaces reportLogo for this and later calls.
        Dim usingGLCoLogo As Boolean = (GLCompanyLogo.Length > 0)
        If usingGLCoLogo Then
            reportLogo = GLCompanyLogo
        End If
        If rpt Is Nothing Then
            rpt = Me
        End If
        ' Section report units are inches, so every margin is half an inch.
        With rpt.PageSettings.Margins
            .Left = 0.5
            .Right = 0.5
            .Top = 0.5
            .Bottom = 0.5
        End With
        Dim topLabels As Boolean
        ' The Format handler is attached here as well, so addNumericControlEventHandlers is not
        ' needed after setLayout.
        For Each s As SectionReportModel.Section In rpt.Sections
            AddHandler s.Format, AddressOf Me.formatNumericControls
            topLabels = False
            fntSize = detailFontSize
            If TypeOf (s) Is SectionReportModel.PageHeader Then
                If logoSection Is Nothing Then
                    logoSection = s
                End If
                s.CanGrow = True
            End If
            If TypeOf (s) Is SectionReportModel.GroupHeader Then
                topLabels = True
                fntSize = groupFontSize
                ' GroupKeepTogether.All keeps the whole group on one page when it fits.
                CType(s, SectionReportModel.GroupHeader).GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
            End If
            If TypeOf (s) Is SectionReportModel.Detail Then
                fntSize = detailFontSize
            End If
            If TypeOf (s) Is SectionReportModel.GroupFooter Then
                topLabels = True
                fntSize = subTotalFontSize
            End If
            If TypeOf (s) Is SectionReportModel.PageFooter Then
                pageFooter = s
                fntSize = pageFooterFontSize
            End If
            If TypeOf (s) Is SectionReportModel.ReportFooter Then
                topLabels = True
                fntSize = grandTotalFontSize
            End If
            For Each ctl In s.Controls
                If TypeOf ctl Is SectionReportModel.Label Or TypeOf ctl Is SectionReportModel.TextBox Then
                    addControlStyle(ctl, "font-family", reportFont)
                    ' Only untagged controls get the section font size, plus bold in group
                    ' headers, group footers and report footers. "heading" controls are resized
                    ' later to topLabelsFontSize, and "detail" controls to detailFontSize.
                    ' Hashtable.Add rejects duplicate keys, so names must be unique within each of
                    ' those tagged sets.
                    If m.OverrideBlank(ctl.Tag).Length = 0 Then
                        addControlStyle(ctl, "font-size", fntSize.ToString + "pt")
                        If topLabels Then
                            addControlStyle(ctl, "font-weight", "bold")
                        End If
                    Else
                        If m.OverrideBlank(ctl.Tag).ToLower = "heading" Then
                            borderControls.Add(ctl.Name, ctl)
                        End If
                        If m.OverrideBlank(ctl.Tag).ToLower = "detail" Then
                            topLabelControls.Add(ctl.Name, ctl)
                        End If
                    End If
                    If TypeOf (ctl) Is SectionReportModel.TextBox Then
                        ' A text box with OutputFormat "d" is given the regional short date
                        ' pattern at design time.
                        If ctl.OutputFormat = "d" Then ctl.OutputFormat = shortDatePattern
                    End If
                End If
                ' This test sits outside the Label/TextBox test, so lines and other control types
                ' can also be tagged "aboveheadingline".
                If m.OverrideBlank(ctl.Tag).ToLower = "aboveheadingline" Then
                    Me.addHeaderControlAboveLine(ctl)
                End If
            Next
        Next

        ' The logo is added only for PDF exports when showLogo is set and the file resolved from
        ' rootPath exists. Otherwise the stack starts at 0.
        If showLogo And reportExportType = ReportRunManager.exportType.PDF Then
            If reportLogo.Length > 0 Then
                Dim logo As String = m.LogoPath(rootPath, reportLogo, Nothing)
                If m.FileExists(logo) Then
                    Dim img As New SectionReportModel.Picture
                    Dim titleLabelHeight As Single
                    With img
                        .Name = "imgLogo"
                        Try
                            ' Reading the bytes first and building the image from a memory stream
                            ' means the Image does not depend on the file staying open.
                            Dim byImage() As Byte = IO.File.ReadAllBytes(logo)
                            Dim mStr As New IO.MemoryStream(byImage)

                            .Image = System.Drawing.Image.FromStream(mStr)
                            .Visible = True
                            .PictureAlignment = SectionReportModel.PictureAlignment.TopLeft
                            .Top = 0
                            .Left = 0

                            ' Pixel height divided by dots per inch gives inches. A 150 px image
                            ' at 96 dpi becomes 1.5625 in tall, and the stack then continues at
                            ' 1.6125.
                            .Height = .Image.Height / .Image.VerticalResolution
                            titleLabelHeight = .Height
                            ' The picture spans the full print width, and SizeModes.Clip cuts off
                            ' anything wider instead of scaling it.
                            .Width = rpt.PrintWidth
                            .SizeMode = SectionReportModel.SizeModes.Clip
                        Catch e As Exception
                            'process errors by proceeding with invisible stock image.
                            .Visible = False
                            .Height = 0
                            titleLabelHeight = 0
                        End Try
                    End With

                    logoSection.Controls.Add(img)
                    logoSection.Height = logoSection.Height + titleLabelHeight
                    topLabelsYOffset = titleLabelHeight + 0.05
                End If
            End If
        End If

        ' The title is placed at the current stack height. In Excel exports it is two points
        ' larger than titleFontSize, so 14pt at the default of 12.
        If m.OverrideBlank(titleLabel).Length > 0 Then
            ctlTitleLabel = New SectionReportModel.TextBox
            If reportExportType = ReportRunManager.exportType.EXCEL Then
                addControlStyle(ctlTitleLabel, "font-size", (titleFontSize + 2).ToString + "pt")       'temporary fix for export spacing issue
            Else
                addControlStyle(ctlTitleLabel, "font-size", titleFontSize.ToString + "pt")
            End If
            addControlStyle(ctlTitleLabel, "font-weight", "bold")
            addControlStyle(ctlTitleLabel, "font-family", reportFont)
            With ctlTitleLabel
                .Name = "lblTitle"
                .Left = 0
                .Top = topLabelsYOffset
                .Width = rpt.PrintWidth
                .Text = titleLabel
                .CanGrow = True
                .ForeColor = Color.Black
                ' An alignment of 1 means left, 2 right and 3 center. Any other value falls back
                ' to left.
                Select Case titleAlign
                    Case 1
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                    Case 2
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                    Case 3
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                    Case Else
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End Select
            End With
            logoSection.Controls.Add(ctlTitleLabel)
            ' The offset grows by the box height plus a 0.05 in gap, so the next item starts below
            ' it.
            topLabelsYOffset += ctlTitleLabel.Height + 0.05
        End If

        ' In Excel exports the subtitle uses titleFontSize and is not bold. Otherwise it is two
        ' points smaller and bold, for example 10pt bold at the default of 12.
        If m.OverrideBlank(title2Label).Length > 0 Then
            ctlTitleLabel2 = New SectionReportModel.TextBox
            If reportExportType = ReportRunManager.exportType.EXCEL Then
                addControlStyle(ctlTitleLabel2, "font-size", (titleFontSize).ToString + "pt")       'temporary fix for export spacing issue
            Else
                addControlStyle(ctlTitleLabel2, "font-size", (titleFontSize - 2).ToString + "pt")
                addControlStyle(ctlTitleLabel2, "font-weight", "bold")
            End If
            addControlStyle(ctlTitleLabel2, "font-family", reportFont)
            With ctlTitleLabel2
                .Name = "lblTitle2"
                .Left = 0
                .Top = topLabelsYOffset
                .Width = rpt.PrintWidth
                .Text = title2Label
                .CanGrow = True
                .ForeColor = Color.Black
                Select Case title2Align
                    Case 1
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                    Case 2
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                    Case 3
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                    Case Else
                        .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End Select
            End With
            logoSection.Controls.Add(ctlTitleLabel2)
            topLabelsYOffset += ctlTitleLabel2.Height + 0.05
        End If

        If m.OverrideBlank(conditions).Length > 0 Then
            Dim conditionLabel As New SectionReportModel.TextBox
            addControlStyle(conditionLabel, "font-size", conditionFontSize.ToString + "pt")
            addControlStyle(conditionLabel, "font-style", "italic")
            addControlStyle(conditionLabel, "font-family", reportFont)
            With conditionLabel
                .Name = "txtConditions"
                .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                .Left = 0
                .Top = topLabelsYOffset
                .Width = rpt.PrintWidth
                .Text = conditions
                .CanGrow = True
                .ForeColor = Color.Black
            End With
            ' The text is cut after it is assigned, so the box holds at most 503 characters.
            If conditionLabel.Text.Length > 500 Then conditionLabel.Text = conditionLabel.Text.Substring(0, 500) + "..."
            logoSection.Controls.Add(conditionLabel)

            topLabelsYOffset += conditionLabel.Height + 0.1
        End If

        ' Controls tagged aboveheadingline are moved down by the whole stack height, including the
        ' Y1 and Y2 ends of lines. The lowest bottom edge among them, plus 0.1, becomes the new
        ' stack height.
        Dim maxLblTop As Single = topLabelsYOffset
        For Each de As DictionaryEntry In headerControlsAboveLine
            ctl = de.Value
            With ctl
                .Top = .Top + topLabelsYOffset
            End With
            If TypeOf ctl Is SectionReportModel.Line Then
                With ctl
                    .Y1 = .Y1 + topLabelsYOffset
                    .Y2 = .Y2 + topLabelsYOffset
                End With
            End If
            If (ctl.Top + ctl.Height) > maxLblTop Then
                maxLblTop = ctl.Top + ctl.Height
            End If
        Next
        If headerControlsAboveLine.Count > 0 Then
            topLabelsYOffset = maxLblTop + 0.1
        End If

        ' A thick rule marks the bottom of the generated stack.
        Dim hdrLine As New SectionReportModel.Line
        With hdrLine
            .LineWeight = 3
            .Top = topLabelsYOffset
            .Left = 0
            .Width = rpt.PrintWidth
        End With
        logoSection.Controls.Add(hdrLine)

        'need to handle the heading line crossing other fields/labels being used in header
        '-- if flexible structure needs to be used, then need to loop through logoSection.Controls appropriately and push down  -- similar to Quicken reports.
        'for now, lowest opblocker is in logoSection.height offset
        Dim opBlockerHeight As Single = logoSection.Height
        For Each ctl In logoSection.Controls
            If m.OverrideBlank(ctl.Name) <> "imgLogo" And m.OverrideBlank(ctl.Name) <> "lblTitle" And m.OverrideBlank(ctl.Name) <> "lblTitle2" And m.OverrideBlank(ctl.Name) <> "txtConditions" Then
                If headerControlsAboveLine.Contains(ctl.Name) = False Then
                    If ctl.Top < opBlockerHeight Then
                        opBlockerHeight = ctl.Top
                    End If
                End If
            End If
        Next
        For Each ctl In logoSection.Controls
            If m.OverrideBlank(ctl.Name) <> "imgLogo" And m.OverrideBlank(ctl.Name) <> "lblTitle" And m.OverrideBlank(ctl.Name) <> "lblTitle2" And m.OverrideBlank(ctl.Name) <> "txtConditions" Then
                If headerControlsAboveLine.Contains(ctl.Name) = False Then
                    If ctl.Top < topLabelsYOffset Then
                        ctl.Top = ctl.Top + (topLabelsYOffset - opBlockerHeight)
                    End If
                End If
            End If
        Next

        ' opBlocker ends at the lowest bottom edge among the "heading" controls, or at the thick
        ' line when there are none.
        Dim opBlocker As Single = topLabelsYOffset
        If borderControls.Count > 0 Then
            For Each de As DictionaryEntry In borderControls
                ctl = de.Value
                If ctl.Top + ctl.Height > opBlocker Then
                    opBlocker = ctl.Top + ctl.Height
                End If

                ' The heading controls lose every border because the thin rule drawn under them
                ' replaces the borders.
                bdr = ctl.Border
                With bdr
                    .TopStyle = BorderLineStyle.None
                    .BottomStyle = BorderLineStyle.None
                    .LeftStyle = BorderLineStyle.None
                    .RightStyle = BorderLineStyle.None
                End With
                addControlStyle(ctl, "font-size", topLabelsFontSize.ToString + "pt")
            Next

            hdrLine = New SectionReportModel.Line
            With hdrLine
                .LineWeight = 1
                .Top = opBlocker
                .Left = 0
                .Width = rpt.PrintWidth
            End With
            logoSection.Controls.Add(hdrLine)
        End If
        ' The section height is always reset here, so the header ends 0.1 in below the lowest
        ' rule. Designer controls placed lower than that rely on the section growing.
        opBlocker += 0.1
        logoSection.Height = opBlocker
        If topLabelControls.Count > 0 Then
            For Each de As DictionaryEntry In topLabelControls
                ctl = de.Value

                bdr = ctl.Border
                With bdr
                    .TopStyle = BorderLineStyle.None
                    .BottomStyle = BorderLineStyle.None
                    .LeftStyle = BorderLineStyle.None
                    .RightStyle = BorderLineStyle.None
                End With
                addControlStyle(ctl, "font-size", detailFontSize.ToString + "pt")
            Next
        End If

        If Not pageFooter Is Nothing Then

            ' Every header control moves down 0.1 in, which leaves a gap above the stack when a
            ' page footer exists.
            For Each ctl In logoSection.Controls
                ctl.Top += 0.1
            Next

            ' The footer is 0.2 in high and holds a thick top rule and one row of text at 0.03 in.
            pageFooter.Height = 0.2
            hdrLine = New SectionReportModel.Line
            With hdrLine
                .LineWeight = 3
                .Top = 0
                .Left = 0
                .Width = rpt.PrintWidth
            End With
            pageFooter.Controls.Add(hdrLine)

            If showFooterPageNbr Then
                'end footer line and add page numbers
                Dim lbl As New SectionReportModel.Label
                addControlStyle(lbl, "font-family", reportFont)
                addControlStyle(lbl, "font-size", pageFooterFontSize.ToString + "pt")
                With lbl
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                    .Text = "Page:"
                    ' The row "Page: n of N" starts 1.5 in left of the page center. The boxes are
                    ' laid end to end, so their widths (0.45, 0.35, 0.25, 0.94) fix the positions.
                    .Left = rpt.PrintWidth / 2 - 1.5
                    .Width = 0.45
                    .Top = 0.03
                    .ForeColor = Color.Black
                End With
                pageFooter.Controls.Add(lbl)

                Dim txtPageNumber As New SectionReportModel.TextBox
                addControlStyle(txtPageNumber, "font-family", reportFont)
                addControlStyle(txtPageNumber, "font-size", pageFooterFontSize.ToString + "pt")
                With txtPageNumber
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                    .Left = lbl.Left + lbl.Width
                    .Width = 0.35
                    .Top = 0.03
                    ' A PageCount summary that runs over the whole report shows the number of the
                    ' current page.
                    .SummaryFunc = SectionReportModel.SummaryFunc.Sum
                    .SummaryRunning = SectionReportModel.SummaryRunning.All
                    .SummaryType = SectionReportModel.SummaryType.PageCount
                    .ForeColor = Color.Black
                End With
                pageFooter.Controls.Add(txtPageNumber)


                lbl = New SectionReportModel.Label
                addControlStyle(lbl, "font-family", reportFont)
                addControlStyle(lbl, "font-size", pageFooterFontSize.ToString + "pt")
                With lbl
                    .Text = "of"
                    .Left = txtPageNumber.Left + txtPageNumber.Width
                    .Width = 0.25
                    .Top = 0.03
                    .ForeColor = Color.Black
                End With
                pageFooter.Controls.Add(lbl)

                txtPageNumber = New SectionReportModel.TextBox
                addControlStyle(txtPageNumber, "font-family", reportFont)
                addControlStyle(txtPageNumber, "font-size", pageFooterFontSize.ToString + "pt")
                With txtPageNumber
                    .Left = lbl.Left + lbl.Width
                    .Width = 0.94
                    .Top = 0.03
                    .SummaryFunc = SectionReportModel.SummaryFunc.Sum
                    ' With no running summary, PageCount shows the total number of pages.
                    .SummaryRunning = SectionReportModel.SummaryRunning.None
                    .SummaryType = SectionReportModel.SummaryType.PageCount
                    .ForeColor = Color.Black
                End With
                pageFooter.Controls.Add(txtPageNumber)
            End If

            Dim txtCurrentTime As New SectionReportModel.TextBox
            addControlStyle(txtCurrentTime, "font-family", reportFont)
            addControlStyle(txtCurrentTime, "font-size", pageFooterFontSize.ToString + "pt")
            With txtCurrentTime
                .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                .Width = 2.5
                ' The date box is 2.5 in wide and its right edge sits 1.5 in from the right
                ' margin. The user box below is 1.5 in wide and ends at the margin, so the two
                ' boxes meet.
                .Left = rpt.PrintWidth - .Width - 1.5
                .Top = 0.03
                .Text = datePrinted
                .ForeColor = Color.Black
            End With
            pageFooter.Controls.Add(txtCurrentTime)

            Dim txtUser As New SectionReportModel.TextBox
            addControlStyle(txtUser, "font-family", reportFont)
            addControlStyle(txtUser, "font-size", pageFooterFontSize.ToString + "pt")
            With txtUser
                .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                .Width = 1.5
                .Left = rpt.PrintWidth - .Width
                .Top = 0.03
                .Text = "By: " + userName
                .ForeColor = Color.Black
            End With
            pageFooter.Controls.Add(txtUser)

        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that styles this report with only a title.
    ''' </summary>
    Protected Sub setLayout(ByVal titleLabel As String)
        setLayout(, titleLabel)
    End Sub

    ''' <summary>
    ''' A Nothing argument falls back to this report. Only an exact "c" becomes "n", so
    ''' formatNumericControls then uses FormatNumber instead of FormatCurrency. A format such as
    ''' "c2" is left as it is.
    ''' </summary>
    Public Sub removeCurrencyFormats(ByVal rpt As SectionReport)
        If rpt Is Nothing Then rpt = Me
        For Each s As SectionReportModel.Section In rpt.Sections
            For Each ctl In s.Controls
                If TypeOf ctl Is SectionReportModel.TextBox Then
                    If ctl.OutputFormat = "c" Then ctl.OutputFormat = "n"
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Controls are keyed by Name, and a second control with a name already present is ignored.
    ''' </summary>
    Protected Sub addHeaderControlAboveLine(ByVal ctl)
        If Not headerControlsAboveLine.Contains(ctl.Name) Then
            headerControlsAboveLine.Add(ctl.Name, ctl)
        End If
    End Sub

    ''' <summary>
    ''' Loads the logo into a picture that the caller already placed, keeping its size and position.
    ''' A missing file or an empty reportLogo hides the picture and collapses its height to 0.
    ''' </summary>
    Protected Sub setLogo(ByVal img As GrapeCity.ActiveReports.SectionReportModel.Picture, Optional ByVal GLCompanyLogo As String = "")
        If GLCompanyLogo.Length > 0 Then
            reportLogo = GLCompanyLogo
        End If
        If reportLogo.Length > 0 Then
            Dim logoName As String
            If isWJApp = False Then
                logoName = m.LogoPath(rootPath, reportLogo, Nothing)
            Else
                logoName = m.LogoPath(rootPath, reportLogo, Nothing)
            End If
            If m.FileExists(logoName) Then
                With img
                    Dim byImage() As Byte = IO.File.ReadAllBytes(logoName)
                    Dim mStr As New IO.MemoryStream(byImage)

                    .Image = System.Drawing.Image.FromStream(mStr)
                    .Visible = True
                    .SizeMode = SectionReportModel.SizeModes.Clip
                    .PictureAlignment = SectionReportModel.PictureAlignment.TopLeft
                End With
            Else
                With img
                    .Visible = False
                    .Height = 0
                End With
            End If
        Else
            With img
                .Visible = False
                .Height = 0
            End With
        End If
    End Sub

    ''' <summary>
    ''' Copies fonts and the date pattern by late binding, so parentReport must expose these public
    ''' fields. Call it before setLayout on the subreport so that its styling uses the parent's
    ''' values.
    ''' </summary>
    Public Sub setSubReportFonts(ByVal parentReport)
        With parentReport
            Me.reportFont = .reportFont
            Me.titleFontSize = .titleFontSize
            Me.conditionFontSize = .conditionFontSize
            Me.topLabelsFontSize = .topLabelsFontSize
            Me.groupFontSize = .groupFontSize
            Me.detailFontSize = .detailFontSize
            Me.subTotalFontSize = .subTotalFontSize
            Me.grandTotalFontSize = .grandTotalFontSize
            Me.pageFooterFontSize = .pageFooterFontSize
            Me.shortDatePattern = .shortDatePattern
        End With
    End Sub

    ''' <summary>
    ''' Rewrites the control's Style string through addStyle, and does nothing for Nothing. The
    ''' control is late bound, so any object with a string Style property works.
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
    ''' Rebuilds a "name: value;" style string, replacing the value of styleProperty or appending it
    ''' if it is absent. For example, "font-size: 8pt; color: Red" with font-size 10pt gives
    ''' "font-size: 10pt; color: Red;". Adding font-weight bold to "" gives "font-weight: bold;".
    ''' </summary>
    Private Sub addStyle(ByRef style As String, ByVal styleProperty As String, ByVal value As String)
        Dim parts As String() = style.Split(";")
        Dim newStyle As String = "", stylePart() As String, propertyName As String, propertyValue As String
        Dim propEx As Boolean = False

        If parts.Length = 0 Then
            style = styleProperty + ": " + value + ";"
        Else
            For Each p As String In parts
                stylePart = p.Split(":")
                ' Only pieces that split into exactly two parts at ":" are kept. Blank pieces and
                ' values that contain a colon are dropped from the rebuilt string.
                If stylePart.Length = 2 Then
                    propertyName = stylePart(0).Trim
                    propertyValue = stylePart(1).Trim
                    If propertyName = styleProperty Then
                        propEx = True
                        propertyValue = value
                    End If
                    newStyle = newStyle + propertyName + ": " + propertyValue + "; "
                End If
            Next
            If Not propEx Then
                newStyle = newStyle + styleProperty + ": " + value + ";"
            End If
        End If
        ' Trim removes the trailing space left after the last "; ".
        style = newStyle.Trim
    End Sub
    ''' <summary>
    ''' Works like addStyle, but leaves out every piece whose name equals styleProperty. Pieces that
    ''' do not split into exactly two parts at ":" are dropped here as well.
    ''' </summary>
    Private Sub removeStyle(ByRef style As String, ByVal styleProperty As String)
        Dim parts As String() = style.Split(";")
        Dim newStyle As String = "", stylePart() As String, propertyName As String, propertyValue As String
        Dim propEx As Boolean = False

        If parts.Length = 0 Then
            Exit Sub                'don't have any style definitions
        Else
            For Each p As String In parts
                stylePart = p.Split(":")
                If stylePart.Length = 2 Then
                    propertyName = stylePart(0).Trim
                    propertyValue = stylePart(1).Trim
                    If propertyName <> styleProperty Then
                        newStyle = newStyle + propertyName + ": " + propertyValue + "; "
                    End If
                End If
            Next
        End If
        style = newStyle.Trim
    End Sub

    ''' <summary>
    ''' Turns a raw value into display text according to displayType. DBNull gives "", and types 2,
    ''' 4, 11 and any code not listed return the value unchanged. The function has no declared type,
    ''' so it returns an Object.
    ''' </summary>
    Public Function formatCF(ByVal displayType As Integer, ByVal txtValue As Object, Optional ByVal decimalPlaces As Object = 0)
        Dim decimalSeparator As String = "."
        Dim countryCode As Integer = 1033
        ' The code defaults to 1033 (en-US). A positive LCID of the current culture replaces it,
        ' and the decimal separator is read for that code.
        If Not IsNothing(Globalization.CultureInfo.CurrentCulture) Then
            If (m.OverrideBlank(Globalization.CultureInfo.CurrentCulture.LCID, 0, "") > 0) Then
                countryCode = Globalization.CultureInfo.CurrentCulture.LCID
            End If
            Dim ci As New System.Globalization.CultureInfo(countryCode)
            decimalSeparator = m.ci(countryCode).NumberFormat.NumberDecimalSeparator
        End If

        If Not IsDBNull(txtValue) Then
            Select Case displayType
                Case 1    'money and number
                    ' A "." is swapped for the culture's separator before formatting. With "," as
                    ' separator, "1234.5" and 2 places becomes "1234,5" and then "1.234,50".
                    If InStr(1, txtValue, ".") > 0 Then txtValue = Replace(txtValue, ".", decimalSeparator)
                    txtValue = FormatNumber(txtValue, CInt(decimalPlaces))
                Case 3  'date and datetime
                    ' The text is parsed as an en-US date and then shown in the current culture's
                    ' short date pattern. Text that cannot be parsed throws from here.
                    txtValue = Format(DateTime.Parse(txtValue, New Globalization.CultureInfo(1033)), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                Case 5  'html
                    txtValue = m.StripHTML(txtValue, True, True)
                Case 10 'email
                    txtValue = Replace(txtValue, ",", ", ")
                Case 12
                    txtValue = m.StripHTML(m.OverrideNull(txtValue, ""), False, True)
                Case 13 'email
                    ' Turns a pipe-separated list into a comma-separated one, so "a|b" becomes "a,
                    ' b".
                    txtValue = Replace(txtValue, "|", ", ")
                Case 2, 4, 11
                    'text
            End Select
            Return txtValue
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Builds a multi-line address in which blank address lines are skipped. With addr1 "A", city
    ''' "C", state "S" and zip "Z" the result is "A", a new line, then "C, S Z". The comma is added
    ''' only when state or zip is non-blank, and the space between state and zip is always written.
    ''' </summary>
    Protected Function formatAddress(ByVal addr1, ByVal addr2, ByVal addr3, ByVal city, ByVal state, ByVal zip, Optional ByVal country = "") As String
        Dim newAddrDef As String = ""
        If Len(addr1.ToString.Trim) > 0 Then
            newAddrDef = addr1.ToString.Trim + vbNewLine
        End If
        If Len(addr2.ToString.Trim) > 0 Then
            newAddrDef = newAddrDef + addr2.ToString.Trim + vbNewLine
        End If
        If Len(addr3.ToString.Trim) > 0 Then
            newAddrDef = newAddrDef + addr3.ToString.Trim + vbNewLine
        End If
        newAddrDef = newAddrDef & city.ToString.Trim
        If Len(state.ToString.Trim + zip.ToString.Trim) > 0 Then
            newAddrDef = newAddrDef & ", "
        End If
        newAddrDef = newAddrDef & state.ToString.Trim + " " + zip.ToString.Trim
        ' The country is appended on its own line and is not trimmed.
        If country.ToString.Length > 0 Then newAddrDef = newAddrDef & vbNewLine & country
        Return newAddrDef
    End Function
    ''' <summary>
    ''' Runs on each section's Format event and sets the Text of text boxes from their OutputFormat,
    ''' which is compared in lower case. "n…" gives number formatting and "c…" currency formatting,
    ''' but only in PDF. Other exports get the raw value, which keeps it numeric. "d" re-applies
    ''' shortDatePattern, and "dp" shows datePrintedOnly.
    ''' </summary>
    Protected Sub formatNumericControls(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Object, fmt As String, dp As Int16
        Try

            For Each ctl In sender.Controls
                If TypeOf ctl Is SectionReportModel.TextBox Then
                    fmt = m.OverrideBlank(ctl.OutputFormat).ToLower
                    If fmt.Length > 0 Then
                        ' -1 leaves the number of decimals to the regional default. A suffix sets
                        ' it, so "n2" formats 1234.5 as 1,234.50.
                        dp = -1
                        If fmt.Substring(0, 1) = "n" Then
                            If Not IsDBNull(ctl.Value) Then
                                If IsNumeric(ctl.Value) Then
                                    If reportExportType = ReportRunManager.exportType.PDF Then
                                        If fmt.Length > 1 Then dp = m.OverrideBlank(fmt.Substring(1), -1, "")
                                        ctl.Text = FormatNumber(ctl.Value, dp)
                                    Else
                                        ctl.Text = ctl.Value
                                    End If
                                End If
                            End If
                        End If
                        If fmt.Substring(0, 1) = "c" Then
                            If Not IsDBNull(ctl.Value) Then
                                If IsNumeric(ctl.Value) Then
                                    If reportExportType = ReportRunManager.exportType.PDF Then
                                        If fmt.Length > 1 Then dp = m.OverrideBlank(fmt.Substring(1), -1, "")
                                        ctl.Text = FormatCurrency(ctl.Value, dp)
                                    Else
                                        ctl.Text = ctl.Value
                                    End If
                                End If
                            End If
                        End If
                        If fmt = "d" Then
                            ctl.OutputFormat = shortDatePattern
                            ' Assigning Value again after changing OutputFormat makes the box show
                            ' its current value with the new pattern.
                            ctl.Value = ctl.Value
                        End If

                        If fmt = "dp" Then

                            ctl.Text = datePrintedOnly

                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            ' Any error stops formatting for the rest of this section's controls during this
            ' Format and is not raised to the caller.
            Dim x As String = ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Runs before rendering. For exports other than PDF, it hides repeated headers, stops group
    ''' headers from repeating, keeps group headers and details together, and turns off wrapping on
    ''' labels and text boxes. For PDF, it applies language text to every text box, which needs
    ''' strValues from loadLanguage unless langID is "EN".
    ''' </summary>
    Private Sub ActiveReportBase_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        Dim section As SectionReportModel.Section
        For Each section In Me.Sections
            If Me.reportExportType <> ReportRunManager.exportType.PDF Then
                If section.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader Or section.Type = GrapeCity.ActiveReports.Document.Section.SectionType.ReportHeader Then
                    AddHandler section.Format, AddressOf Me.hidePageHeaders
                End If

                If section.Type = GrapeCity.ActiveReports.Document.Section.SectionType.GroupHeader Then
                    With CType(section, SectionReportModel.GroupHeader)
                        .RepeatStyle = SectionReportModel.RepeatStyle.None
                        .KeepTogether = True
                    End With
                End If

                If section.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail Then
                    With CType(section, SectionReportModel.Detail)
                        .KeepTogether = True
                    End With
                End If

                'this section disables the wrapping of field values when the string is too long.
                'This should correct the garbled output for main reports vs. subreports when the text length is too long.
                For Each ctl In section.Controls
                    If TypeOf (ctl) Is SectionReportModel.Label Or TypeOf (ctl) Is SectionReportModel.TextBox Then
                        ctl.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                    End If
                Next
            End If

            If Me.reportExportType = ReportRunManager.exportType.PDF Then
                For Each ctl In section.Controls
                    'process language substitution
                    If TypeOf ctl Is SectionReportModel.TextBox Then
                        Me.processLanguageReplacement(ctl)
                    End If
                Next
            End If
        Next


    End Sub

    ''' <summary>
    ''' Applies only to exports other than PDF. The report header is always hidden, and the page
    ''' header shows only on page 1, so an export carries a single header.
    ''' </summary>
    Protected Sub hidePageHeaders(ByVal section As SectionReportModel.Section, ByVal e As EventArgs)
        If Me.reportExportType = ReportRunManager.exportType.PDF Then Exit Sub  'don't remove page headers for PDF

        Select Case section.Type
            Case GrapeCity.ActiveReports.Document.Section.SectionType.ReportHeader
                section.Visible = False
            Case GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader
                If Me.PageNumber > 1 Then
                    section.Visible = False
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Replaces the text box's Text with the entry stored under its Name for the current langID.
    ''' Text is left unchanged when no entry exists for the name or the language.
    ''' </summary>
    Private Sub processLanguageReplacement(ByVal ctl As SectionReportModel.TextBox)
        If Me.langID = "EN" Then Exit Sub
        Dim string_value As com.TheSilentGroup.Fluorine.ASObject = strValues(ctl.Name)
        If Not string_value Is Nothing Then
            If string_value(langID) Is Nothing = False Then
                ctl.Text = m.OverrideBlank(string_value(langID))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Keeps the JSON text and deserializes it into strValues. If deserialization fails, strValues
    ''' becomes an empty object, so later lookups find no entries instead of throwing.
    ''' </summary>
    Protected Sub loadLanguage(ByVal stringValueJSON As String)
        Try

            ' Deserialization JSON
            Dim serializer As New GALTEVIO.Framework.Converters.WJsonSerializer()
            Me._stringValueJSON = stringValueJSON
            Me.strValues = serializer.DeserializeObject(Me._stringValueJSON)
        Catch ex As Exception
            strValues = New com.TheSilentGroup.Fluorine.ASObject
        End Try
    End Sub
    ''' <summary>
    ''' Reads values shaped like "x|42|Hello". When the number is 0, it returns "Hello". Otherwise,
    ''' for a language other than EN, it looks up strValues("S_42") for langID and returns that text
    ''' if it is non-empty. If not, it returns "Hello".
    ''' </summary>
    Protected Function localize(ByVal val As String) As String
        Dim valInt As Long
        Dim valStr As String
        Dim valPart As String
        Dim valParts As String()
        valParts = val.Split("|")
        If valParts.Length >= 3 Then
            valInt = m.OverrideBlank(valParts(1), 0, "")
            valStr = m.OverrideBlank(valParts(2))
            If valInt = 0 Then
                Return valStr
            Else
                If valStr.Length > 0 Then
                    If langID <> "EN" Then
                        Dim string_value As com.TheSilentGroup.Fluorine.ASObject = strValues("S_" & valInt)
                        If Not string_value Is Nothing Then
                            If (string_value(langID) Is Nothing = False) Then
                                valPart = m.OverrideBlank(string_value(langID))
                                If valPart.Length > 0 Then
                                    Return valPart
                                End If
                            End If
                        End If
                    End If
                    Return valStr
                End If
            End If
        End If
        ' Values with fewer than three parts, and those with a non-zero number but empty text,
        ' come back unchanged.
        Return val
    End Function
End Class
End Namespace
