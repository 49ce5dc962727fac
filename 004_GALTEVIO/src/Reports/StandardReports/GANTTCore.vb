' Lays out a Gantt chart inside an ActiveReports section report. It builds header text boxes and
' grid lines from a major and a minor scale array, and it fills each detail section from a fixed
' pool of hidden bar shapes that are moved and shown per data row. Each scale item carries
' startPosn and endPosn in scale units. These are divided by 180 to get inches and shifted so the
' leftmost scale position lands at hardLeft. Callers set the public fields, call createControls on
' the detail section, call createHeaders once (it sets scaleLeft, which every position helper
' reads, and hooks BeforePrint), and then call createDetailLine per row and setHeaderStyles after
' data. Shared helpers build and fill the row DataTable and push settings onto a report object.
Imports GALTEVIO.Reports.Framework.ReportDesigner.ReportDesignerUtils
Imports GrapeCity.ActiveReports.Document.Section
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class GANTTCore

    ''' <summary>
    ''' Scale units per inch: a startPosn of 360 becomes 2 inches in scaleToInches.
    ''' </summary>
    Private Const SCALE_MULTIPLIER As Double = 180

    ''' <summary>
    ''' Used only when UseExpandPrintWidth is True. When False, createHeaders grows the report print
    ''' width by at most minGANTTWidth inches instead of to the full chart width.
    ''' </summary>
    Public expandPrintWidth As Boolean = True
    Public minGANTTWidth As Single = 3
    Public startDate As Date
    Public endDate As Date
    ''' <summary>
    ''' Each item is read by key: startPosn, endPosn and text; minor items also need startDate and
    ''' endDate. The date searches in getBarLeft and getBarRight assume minor items are in ascending
    ''' date order.
    ''' </summary>
    Public majorScale As Array
    Public minorScale As Array
    ''' <summary>
    ''' Inch offset where the leftmost scale position is drawn. Today lines and blockouts at or left
    ''' of it are not drawn.
    ''' </summary>
    Public hardLeft As Single
    ''' <summary>
    ''' Filled by createHeaders with the left edge of each minor header box and never cleared, so
    ''' entries accumulate if createHeaders runs more than once.
    ''' </summary>
    Public alVerticalLinePos As New ArrayList
    Public showTodayLine As Boolean = False
    ''' <summary>
    ''' Master switch: when False, createHeaders leaves rpt.PrintWidth untouched whatever
    ''' expandPrintWidth says.
    ''' </summary>
    Public UseExpandPrintWidth As Boolean = True

    Private u As New GALTEVIO.Framework.Utilities
    Private rpt As Framework.ActiveReportBase
    ''' <summary>
    ''' Leftmost scale position in inches, set by createHeaders. Until then it is 0, so bars
    ''' positioned earlier are not shifted.
    ''' </summary>
    Private scaleLeft As Double

    ''' <summary>
    ''' The values run 2 through 7. getTypeName turns each into a name prefix, and the pool index is
    ''' appended, as in "barMain0".
    ''' </summary>
    Enum controlType As Short
        PCT_BAR = 2
        MAIN_BAR
        LEFT_TAIL
        RIGHT_TAIL
        MAIN_BARLABEL
        SECONDARY_BAR
    End Enum

    ''' <summary>
    ''' The report is kept for PrintWidth changes and for its addControlStyle and removeControlStyle
    ''' helpers.
    ''' </summary>
    Public Sub New(ByRef rpt As Framework.ActiveReportBase)
        Me.rpt = rpt
    End Sub

    ''' <summary>
    ''' Compared against zoomLevel. Only ZOOM_DAY changes layout here, and only when showWeekend is
    ''' 0.
    ''' </summary>
    Public Const ZOOM_YEAR As String = "YEAR"
    Public Const ZOOM_QUARTER As String = "QUARTER"
    Public Const ZOOM_MONTH As String = "MONTH"
    Public Const ZOOM_WEEK As String = "WEEK"
    Public Const ZOOM_DAY As String = "DAY"
    Public Const ZOOM_HOUR As String = "HOUR"

    Public zoomLevel As String
    ''' <summary>
    ''' 0 with ZOOM_DAY collapses Saturday and Sunday out of the headers and bar ends; any other
    ''' value keeps the calendar layout.
    ''' </summary>
    Public showWeekend As Integer

    ''' <summary>
    ''' Items need UserKey and EventStart. createHeaders draws a one-day block only for items whose
    ''' UserKey is 0 or less.
    ''' </summary>
    Public blockoutDays As Array

    ' Get the base name for a type of control.
    Private Function getTypeName(ByVal type As controlType) As String
        ' Any value outside the enum yields an empty prefix.
        Select Case type
            Case controlType.PCT_BAR
                Return "barPct"
            Case controlType.MAIN_BAR
                Return "barMain"
            Case controlType.LEFT_TAIL
                Return "tailLeft"
            Case controlType.RIGHT_TAIL
                Return "tailRight"
            Case controlType.MAIN_BARLABEL
                Return "barMainLabel"
            Case controlType.SECONDARY_BAR
                Return "barSecondary"
        End Select

        Return ""
    End Function

    ' Create controls once for the given report per count specified.
    Public Sub createControls(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, Optional ByVal count As Integer = 1)
        createPctBars(section, count)
        createMainBars(section, count)
        createSecondaryBars(section, count)
        createTails(section, count)
    End Sub

    ' Allows access to controls through type and index.
    Public Function getControl(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal type As controlType, ByVal index As Integer) As GrapeCity.ActiveReports.SectionReportModel.ARControl
        ' Linear scan with an exact name compare, so "barMain1" never matches "barMain10". The
        ' first match wins, and no match gives Nothing.
        For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In section.Controls
            If ctl.Name = (getTypeName(type) & index.ToString) Then
                Return ctl
            End If
        Next

        Return Nothing
    End Function

    ' Create the percent complete bars, once per count.
    Private Sub createPctBars(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal count As Integer)
        Dim m As GrapeCity.ActiveReports.SectionReportModel.Shape

        For i As Integer = 0 To count - 1
            m = New GrapeCity.ActiveReports.SectionReportModel.Shape

            With m
                ' For example "barPct0". renderDataPoint looks these up by the same name.
                .Name = getTypeName(controlType.PCT_BAR) & i.ToString
                .BackColor = Drawing.Color.Black
                .LineColor = Drawing.Color.Black
                .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                .LineWeight = 1
                .RoundingRadius = 40
                ' Top 0.05 with height 0.04 puts this thin strip inside the 0.13-tall main bar,
                ' from 0.05 to 0.09.
                .Top = 0.05
                .Height = 0.04
                .Width = 0.2
                .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.RoundRect
                ' Every pooled control starts hidden. renderDataPoint shows only the pieces a row
                ' needs.
                .Visible = False
            End With

            section.Controls.Add(m)
        Next
    End Sub

    ' Create the main bars and their labels.
    Private Sub createMainBars(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal count As Integer)
        Dim m As GrapeCity.ActiveReports.SectionReportModel.Shape
        Dim lbl As GrapeCity.ActiveReports.SectionReportModel.Label

        For i As Integer = 0 To count - 1
            m = New GrapeCity.ActiveReports.SectionReportModel.Shape
            With m
                .Name = getTypeName(controlType.MAIN_BAR) & i.ToString
                .BackColor = Drawing.Color.Transparent
                .LineColor = Drawing.Color.Black
                .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                .LineWeight = 1
                .Top = 0
                .Height = 0.13
                .Width = 0.2
                .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.Rectangle
                .Visible = False
            End With

            section.Controls.Add(m)

            lbl = New GrapeCity.ActiveReports.SectionReportModel.Label

            With lbl
                ' "barMainLabel" starts with "barMain", so the main-bar prefix check in
                ' hideAllControls also matches these labels.
                .Name = getTypeName(controlType.MAIN_BARLABEL) & i.ToString

                .Top = 0
                .Height = 0.13
                .Width = 0.2

                .BackColor = Drawing.Color.Transparent

                .BringToFront()
                .Visible = False
            End With

            section.Controls.Add(lbl)
        Next

    End Sub

    ' Create the secondary (inner) bars.
    Private Sub createSecondaryBars(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal count As Integer)
        Dim m As GrapeCity.ActiveReports.SectionReportModel.Shape

        For i As Integer = 0 To count - 1
            m = New GrapeCity.ActiveReports.SectionReportModel.Shape

            With m
                .Name = getTypeName(controlType.SECONDARY_BAR) & i.ToString
                .BackColor = Drawing.Color.Transparent
                .LineColor = Drawing.Color.Black
                .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                .LineWeight = 1
                .Top = 0
                .Height = 0.13
                .Width = 0.2
                .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.Rectangle
                .Visible = False
            End With

            section.Controls.Add(m)
        Next
    End Sub

    Private Sub createTails(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal count As Integer)
        Dim m As GrapeCity.ActiveReports.SectionReportModel.Shape

        For i As Integer = 0 To count - 1

            m = New GrapeCity.ActiveReports.SectionReportModel.Shape
            With m
                ' Tails are 0.03 wide and 0.14 tall, slightly taller than the 0.13 main bar, so
                ' they stand out at the bar ends.
                .Name = getTypeName(controlType.LEFT_TAIL) & i.ToString
                .BackColor = Drawing.Color.Transparent
                .LineColor = Drawing.Color.Black
                .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                .LineWeight = 1
                .RoundingRadius = 40
                .Top = 0
                .Height = 0.14
                .Width = 0.03
                .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.RoundRect
                .Visible = False
            End With

            section.Controls.Add(m)

            m = New GrapeCity.ActiveReports.SectionReportModel.Shape
            With m
                .Name = getTypeName(controlType.RIGHT_TAIL) & i.ToString
                .BackColor = Drawing.Color.Transparent
                .LineColor = Drawing.Color.Black
                .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                .LineWeight = 1
                .RoundingRadius = 40
                .Top = 0
                .Height = 0.14
                .Width = 0.03
                .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.RoundRect
                .Visible = False
            End With

            section.Controls.Add(m)
        Next

    End Sub

    ' NOTE: call this for each detail line, but before populating it.  effectively invisibilizes everything.
    Private Sub hideAllControls(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section)
        ' Hides pooled controls by name prefix rather than by exact name, so every index is
        ' covered. Any other control whose name starts with one of the prefixes is hidden too.
        For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In section.Controls
            ' Milestone marker. It is hidden for every row and shown again by renderDataPoint only
            ' when duration is 0.
            If ctl.Name = "Picture1" Then
                ctl.Visible = False
            End If

            ' The empty Then branch skips names shorter than the prefix. Substring would throw for
            ' them: a control named "txt" (3 characters) cannot be cut to the 7-character
            ' "barMain".
            If ctl.Name.Length < getTypeName(controlType.MAIN_BAR).Length Then
            ElseIf ctl.Name.Substring(0, getTypeName(controlType.MAIN_BAR).Length) = getTypeName(controlType.MAIN_BAR) Then
                ctl.Visible = False
            End If

            If ctl.Name.Length < getTypeName(controlType.MAIN_BARLABEL).Length Then
            ElseIf ctl.Name.Substring(0, getTypeName(controlType.MAIN_BARLABEL).Length) = getTypeName(controlType.MAIN_BARLABEL) Then
                ctl.Visible = False
            End If
            If ctl.Name.Length < getTypeName(controlType.SECONDARY_BAR).Length Then

            ElseIf ctl.Name.Substring(0, getTypeName(controlType.SECONDARY_BAR).Length) = getTypeName(controlType.SECONDARY_BAR) Then
                ctl.Visible = False
            End If

            If ctl.Name.Length < getTypeName(controlType.PCT_BAR).Length Then

            ElseIf ctl.Name.Substring(0, getTypeName(controlType.PCT_BAR).Length) = getTypeName(controlType.PCT_BAR) Then
                ctl.Visible = False
            End If

            If ctl.Name.Length < getTypeName(controlType.LEFT_TAIL).Length Then
            ElseIf ctl.Name.Substring(0, getTypeName(controlType.LEFT_TAIL).Length) = getTypeName(controlType.LEFT_TAIL) Then
                ctl.Visible = False
            End If

            If ctl.Name.Length < getTypeName(controlType.RIGHT_TAIL).Length Then
            ElseIf ctl.Name.Substring(0, getTypeName(controlType.RIGHT_TAIL).Length) = getTypeName(controlType.RIGHT_TAIL) Then
                ctl.Visible = False
            End If
        Next

    End Sub

    ' NOTE: Call once at the beginning (after controls has been called and before any data is filled in)
    Public Sub createHeaders(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section,
                             ByVal detailSection As GrapeCity.ActiveReports.SectionReportModel.Section)
        Dim tb As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim line As GrapeCity.ActiveReports.SectionReportModel.Line
        Dim posn As Single

        ' Separators, the today line and blockouts added below to the detail section are reordered
        ' and stretched by this handler on every print. A second call to createHeaders attaches it
        ' again.
        AddHandler detailSection.BeforePrint, AddressOf detailBeforePrintHandler

        ' scaleLeft is the smaller of the first major and the first minor startPosn. For example,
        ' 90 and 0 give 0. If both are 180, scaleLeft becomes 1 inch, so position 180 draws at
        ' hardLeft.
        If majorScale.Length > 0 Then
            scaleLeft = u.OverrideBlank(majorScale(0)("startPosn"), 0R)
        End If

        If minorScale.Length > 0 Then
            scaleLeft = Math.Min(scaleLeft, u.OverrideBlank(minorScale(0)("startPosn"), 0R))
        End If

        scaleLeft = scaleToInches(scaleLeft)

        For i As Integer = 0 To majorScale.Length - 1
            tb = New GrapeCity.ActiveReports.SectionReportModel.TextBox

            With tb

                Dim ht As ASObject = majorScale(i), startPosn As Double, modEndPosn As Double = 0, offset As Double, counter As Integer
                ' Day zoom without weekends: each major item keeps 5/7 of its span and shifts left
                ' by 2/7 of a span per item already placed. counter has no initializer inside the
                ' loop, so in VB it keeps its value across iterations.
                If zoomLevel = ZOOM_DAY And showWeekend = 0 Then

                    ' Example: startPosn 700, endPosn 1400, counter 1 gives modEndPosn 200 and
                    ' offset 500. The new endPosn is 500 + 700*5/7 = 1000, a 500-unit-wide box.
                    modEndPosn = (u.OverrideBlank(ht("endPosn"), 0R) - u.OverrideBlank(ht("startPosn"))) * 2 / 7
                    offset = u.OverrideBlank(ht("startPosn"), 0R) - modEndPosn * counter
                    ' This writes back into the majorScale item, so anything reading that item's
                    ' endPosn later sees the shortened value.
                    ht.Item("endPosn") = offset + (u.OverrideBlank(ht("endPosn"), 0R) - u.OverrideBlank(ht("startPosn"))) * 5 / 7
                    startPosn = offset
                Else

                    startPosn = u.OverrideBlank(ht("startPosn"), 0R)
                End If

                ' getCtlLeft computes hardLeft + startPosn/180 - scaleLeft. For example, hardLeft
                ' 2, scaleLeft 0 and startPosn 360 give 4 inches.
                .Left = getCtlLeft(startPosn)
                .Top = 0
                .Width = scaleToInches(u.OverrideBlank(ht("endPosn"), 0R) - startPosn)
                .Height = 0.17
                .Text = u.OverrideBlank(ht("text"))
                .Tag = "heading"

                .Name = "txtMajor" & i.ToString

                ' posn tracks the rightmost header edge in inches. It sets the axis line length
                ' and the print width check below.
                posn = Math.Max(posn, .Left + .Width)
                counter += 1
            End With

            section.Controls.Add(tb)
        Next

        ' counter2 counts Saturdays passed, and modEndPosn2 is twice the latest Saturday's width.
        ' Weekday boxes shift left by their product, so days should share one width.
        Dim counter2 As Integer = 0
        Dim modEndPosn2 As Double = 0
        Dim offset2 As Double
        For i As Integer = 0 To minorScale.Length - 1
            tb = New GrapeCity.ActiveReports.SectionReportModel.TextBox

            Dim ht As ASObject = minorScale(i), dt As Date
            If zoomLevel = ZOOM_DAY And showWeekend = 0 Then
                ' Saturday and Sunday items get no text box, which leaves gaps in the txtMinor
                ' numbering. setHeaderStyles tolerates those gaps.
                dt = u.ParseStringToDate(ht("startDate"))
                If Not IsNothing(dt) Then
                    If dt.DayOfWeek = DayOfWeek.Monday Or dt.DayOfWeek = DayOfWeek.Tuesday Or dt.DayOfWeek = DayOfWeek.Wednesday Or dt.DayOfWeek = DayOfWeek.Thursday Or dt.DayOfWeek = DayOfWeek.Friday Then
                        With tb
                            ' Example with 36-unit days starting Monday at 0: Friday ends at 180
                            ' and the next Monday starts at 252. After one Saturday the shift is
                            ' 72, so that Monday moves to 180, right after Friday.
                            .Left = getCtlLeft(u.OverrideBlank(ht("startPosn"), 0R) - modEndPosn2 * counter2)
                            .Top = 0.17
                            .Width = scaleToInches(u.OverrideBlank(ht("endPosn"), 0R) - u.OverrideBlank(ht("startPosn"), 0R))
                            .Height = 0.17
                            .Text = u.OverrideBlank(ht("text"))
                            .Tag = "heading"

                            .Name = "txtMinor" & i.ToString

                            posn = Math.Max(posn, .Left + .Width)
                        End With
                        section.Controls.Add(tb)
                        alVerticalLinePos.Add(tb.Left)
                    ElseIf dt.DayOfWeek = DayOfWeek.Saturday Then
                        ' Sunday matches neither branch. It is skipped without counting, and the
                        ' doubled Saturday width covers both weekend days.
                        counter2 += 1
                        modEndPosn2 = (u.OverrideBlank(ht("endPosn"), 0R) - u.OverrideBlank(ht("startPosn"), 0R)) * 2
                    End If
                End If

            Else
                offset2 = u.OverrideBlank(ht("startPosn"), 0R)

                With tb
                    .Left = getCtlLeft(offset2)
                    .Top = 0.17
                    .Width = scaleToInches(u.OverrideBlank(ht("endPosn"), 0R) - offset2)
                    .Height = 0.17
                    .Text = u.OverrideBlank(ht("text"))
                    .Tag = "heading"

                    .Name = "txtMinor" & i.ToString

                    posn = Math.Max(posn, .Left + .Width)
                End With
                section.Controls.Add(tb)
                alVerticalLinePos.Add(tb.Left)
            End If
        Next

        ' Rule under the major header row, from hardLeft to the rightmost header edge.
        line = New GrapeCity.ActiveReports.SectionReportModel.Line

        With line
            .X1 = reportSafe(hardLeft)
            .X2 = reportSafe(posn)
            .Y1 = 0.17
            .Y2 = 0.17
        End With

        section.Controls.Add(line)

        ' Only minor boxes that were shown add separator positions. The separators go into the
        ' detail section, and the BeforePrint handler stretches them to the row height.
        For Each vertLinePos As Single In alVerticalLinePos
            line = New GrapeCity.ActiveReports.SectionReportModel.Line

            With line
                .X1 = reportSafe(vertLinePos)
                .X2 = reportSafe(vertLinePos)
                .Y1 = 0
                .Y2 = 0.17
                .LineColor = Drawing.Color.LightGray
                .Tag = "GANTTSep"
            End With

            detailSection.Controls.Add(line)
        Next

        ' Example: PrintWidth 6 and posn 10 give 10 when expandPrintWidth is True and min(6+3, 10)
        ' = 9 when it is False with minGANTTWidth 3. When posn is not wider, nothing changes.
        If UseExpandPrintWidth Then
            If expandPrintWidth Then
                ' expand the print width only if the new print width is larger
                If rpt.PrintWidth < posn Then
                    rpt.PrintWidth = posn
                End If
            Else
                If rpt.PrintWidth < posn Then
                    rpt.PrintWidth = Math.Min(rpt.PrintWidth + minGANTTWidth, posn)
                End If
            End If
        End If

        Dim thisLeft As Single

        If showTodayLine Then
            ' With defaultHardRight False, getBarLeft returns -1 once today is past the last minor
            ' endDate. It returns hardLeft when today is before the first minor item, and the test
            ' below rejects both cases.
            thisLeft = getBarLeft(Today, , False)

            ' only render the today line if we are in range.
            If thisLeft >= 0 And thisLeft > hardLeft Then
                ' The header copy spans both header rows (0.34). The detail copy is 0.17 tall, and
                ' the BeforePrint handler only sends it to the back without stretching it.
                line = New GrapeCity.ActiveReports.SectionReportModel.Line

                With line
                    .X1 = getBarLeft(Today)
                    .X2 = .X1
                    .Y1 = 0
                    .Y2 = 0.34
                    .LineColor = Drawing.Color.OrangeRed
                    .Tag = "GANTTToday"
                End With

                section.Controls.Add(line)

                line = New GrapeCity.ActiveReports.SectionReportModel.Line

                With line
                    .X1 = getBarLeft(Today)
                    .X2 = .X1
                    .Y1 = 0
                    .Y2 = 0.17
                    .LineColor = Drawing.Color.OrangeRed
                    .Tag = "GANTTToday"
                End With

                detailSection.Controls.Add(line)
            End If
        End If

        If Not blockoutDays Is Nothing Then
            For Each ht As ASObject In blockoutDays
                ' getBarLeft and getBarRight on the same date give the column for that single day.
                ' A date before the visible range comes back as hardLeft and is therefore skipped.
                If ht("UserKey") <= 0 Then

                    Dim thisDate As Date = ht("EventStart"), thisHead As Single, ctl As GrapeCity.ActiveReports.SectionReportModel.Shape, thisEnd As Single

                    thisHead = getBarLeft(thisDate)
                    thisEnd = getBarRight(thisDate)

                    If thisHead > hardLeft Then
                        ctl = New GrapeCity.ActiveReports.SectionReportModel.Shape
                        With ctl
                            .BackColor = Drawing.Color.Black
                            .LineColor = Drawing.Color.Black
                            .LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Solid
                            .LineWeight = 1
                            .Left = thisHead
                            .Top = 0
                            .Height = 0.17
                            .Width = thisEnd - thisHead
                            .Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.Rectangle
                            .Tag = "GANTTBlockout"
                        End With

                        detailSection.Controls.Add(ctl)
                    End If

                End If
            Next
        End If
    End Sub

    ' NOTE: This function should be called only once, and *after* data is populated into the grid.
    Public Sub setHeaderStyles(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section)
        ' Looks headers up by the names createHeaders gave them. Every txtMajor index is expected
        ' to exist, while missing txtMinor names are skipped.
        Dim tb As GrapeCity.ActiveReports.SectionReportModel.TextBox

        For i As Integer = 0 To majorScale.Length - 1
            tb = section.Controls("txtMajor" & i.ToString)

            With tb
                .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                ' font-size is removed before 7pt is added, so each header ends with a single
                ' font-size entry from these helpers.
                rpt.addControlStyle(tb, "font-weight", "bold")
                rpt.removeControlStyle(tb, "font-size")
                rpt.addControlStyle(tb, "font-size", "7pt")
            End With
        Next

        For i As Integer = 0 To minorScale.Length - 1
            ' Weekend minor items have no box when weekends are hidden. A lookup that raises
            ' ArgumentException is treated as absent.
            Try
                tb = section.Controls("txtMinor" & i.ToString)
            Catch ex As ArgumentException
                tb = Nothing
            End Try

            If Not IsNothing(tb) Then

                With tb
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    rpt.addControlStyle(tb, "font-weight", "bold")
                    rpt.removeControlStyle(tb, "font-size")
                    rpt.addControlStyle(tb, "font-size", "7pt")
                End With
            End If
        Next
    End Sub

    ' This function supports an array of dataItems, or one.
    Public Function createDetailLine(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section,
                                     ByRef data As Array) As Boolean
        ' Invisibilize everything
        hideAllControls(section)

        ' Item i uses pooled control set i. The result is False for an empty array, and otherwise
        ' False only when every item is turned off by its display key.
        Dim printedSomething As Boolean = False

        ' The early return still comes after hideAllControls, so an empty array leaves the section
        ' blank.
        If data.Length = 0 Then
            Return False
        End If

        For i As Integer = 0 To data.Length - 1
            If renderDataPoint(section, data(i), i) Then
                printedSomething = True
            End If
        Next

        Return printedSomething
    End Function

    ' Single version of above
    Public Function createDetailLine(ByRef section As GrapeCity.ActiveReports.SectionReportModel.Section,
                                     ByRef item As ASObject) As Boolean
        ' Invisibilize everything
        hideAllControls(section)
        ' Uses control set 0, the optional index's default.
        Return renderDataPoint(section, item)
    End Function

    Private Function renderDataPoint(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section,
                                     ByRef item As ASObject,
                                     Optional ByVal index As Integer = 0) As Boolean
        ' A missing display value counts as shown. Only an explicit false makes the row report
        ' nothing printed.
        If Not u.OverrideBlank(item("display"), True) Then
            Return False
        End If

        ' if either start or end are DBNULL, skip this one entirely
        If IsDBNull(item("start")) Then Return True
        If IsDBNull(item("end")) Then Return True

        Dim start As Date = item("start"), labelEnd As Date = item("end")

        Dim label As String = u.OverrideBlank(item("displayName"))

        ' A bar entirely before startDate or entirely after endDate draws nothing and still
        ' reports True. A bar that overlaps the window is drawn, and its ends are limited by the
        ' scale search in getBarLeft and getBarRight.
        If start.Date < startDate And labelEnd.Date < startDate Then
            Return True
        ElseIf start.Date > endDate And labelEnd.Date > endDate Then
            Return True
        End If

        Dim percComp As Long = u.OverrideBlank(item("percComp"), 0)
        Dim duration As Long = u.OverrideBlank(item("duration"), 0)

        ' GANTTWizard pass these around as ints.  neat!
        Dim color As Integer = u.OverrideBlank(item("color"), 0)
        Dim secondaryColor As Integer = u.OverrideBlank(item("secondaryColor"), 0)
        Dim s As Single, e As Single

        s = getBarLeft(start)
        ' With weekends collapsed, the right edge comes from the working-day duration rather than
        ' the calendar end date.
        If zoomLevel = ZOOM_DAY And showWeekend = 0 Then
            e = getBarRightExcludeWeekend(start, labelEnd, duration)
        Else
            e = getBarRight(labelEnd)
        End If
        ' -1 marks "no tail". Tails appear only at ends that fall inside the date window, so a bar
        ' cut off by the window shows no tail on that side.
        Dim labelS As Single = -1, labelE As Single = -1
        Dim showTails As Boolean = u.OverrideBlank(item("showSummaryTails"), False)

        If showTails Then
            ' If the actual start date starts before startDate, we don't need a left hand tail underneath the bar.
            If start.Date >= startDate Then labelS = s
            ' If the actual end date ends after endDate, display the right hand tail on the bar.
            If labelEnd.Date <= endDate Then labelE = e
        End If

        Dim persCompPosn As Single

        ' Example: a 10-day bar at 30% gives bdDays 10, and perDate falls 3 days after start. That
        ' day's left edge becomes the end of the progress strip.
        If percComp < 100 Then
            Dim bdDays As Long = DateDiff(DateInterval.Day, start, labelEnd),
                perDate As Date = DateAdd(DateInterval.Day, bdDays * (percComp / 100), start)

            persCompPosn = getBarLeft(perDate)
        Else
            ' don't base a task with 100% complete at the last day of work on the bound of the work
            ' instead, bind to the end of the bar.
            persCompPosn = e
        End If

        ' All six lookups return Nothing if index is at or past the count given to createControls.
        Dim m As GrapeCity.ActiveReports.SectionReportModel.Shape = getControl(section, controlType.PCT_BAR, index)
        Dim l As GrapeCity.ActiveReports.SectionReportModel.Shape = getControl(section, controlType.MAIN_BAR, index)
        Dim l2 As GrapeCity.ActiveReports.SectionReportModel.Shape = getControl(section, controlType.SECONDARY_BAR, index)
        Dim lblm As GrapeCity.ActiveReports.SectionReportModel.Label = getControl(section, controlType.MAIN_BARLABEL, index)
        Dim tl As GrapeCity.ActiveReports.SectionReportModel.Shape = getControl(section, controlType.LEFT_TAIL, index)
        Dim tr As GrapeCity.ActiveReports.SectionReportModel.Shape = getControl(section, controlType.RIGHT_TAIL, index)


        ' support placement of a milestone graphic marker.
        ' if the duration is zero, it indicates a milestone
        ' and we should just place it on the first day.
        If duration = 0 Then
            If Not section.Controls("Picture1") Is Nothing Then
                Dim pic As GrapeCity.ActiveReports.SectionReportModel.Picture
                pic = section.Controls("Picture1")
                pic.Visible = True
                pic.Left = reportSafe(s - (pic.Width / 2))
            End If
        Else
            With l
                .Visible = True
                .Left = reportSafe(s)
                ' Only Left is clamped by reportSafe. The width is the raw difference of the two
                ' computed edges.
                .Width = e - s
                ' A missing barHeight falls back to 0.13, the height the pooled bar was created
                ' with.
                .Height = u.OverrideBlank(item("barHeight"), 0.13R)
                ' The intToColor() conversion function will do fine as long as we get clean color ints.
                .BackColor = intToColor(color)
                .LineColor = intToColor(color)
            End With

            If label.Length > 0 Then
                With lblm
                    .Visible = True
                    .Text = label
                    .Left = reportSafe(s)
                    .Width = e - s
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                    .WrapMode = WrapMode.NoWrap
                    .VerticalAlignment = VerticalTextAlignment.Middle
                    rpt.addControlStyle(lblm, "font-weight", "bold")
                    rpt.addControlStyle(lblm, "font-size", "6pt")
                    .BringToFront()
                End With
            End If

            If showTails Then
                ' With tails, the outline takes the fill color, so bar and tails read as one solid
                ' shape.
                l.LineColor = l.BackColor

                If labelS >= 0 Then
                    With tl
                        .Visible = True
                        .Left = reportSafe(labelS)
                        .BackColor = l.BackColor
                        .LineColor = .BackColor
                    End With
                End If

                If labelE >= 0 Then
                    With tr
                        .Visible = True
                        ' Left is set one tail width back so the tail's right edge sits exactly on
                        ' the bar end e.
                        .Left = reportSafe(labelE - tr.Width)
                        .BackColor = l.BackColor
                        .LineColor = .BackColor
                    End With
                End If

                ' The secondary bar shows only with tails, and secondaryColor defaults to 0, so it
                ' is shown unless the item supplies a negative color.
                If secondaryColor >= 0 Then
                    With l2
                        .Visible = True
                        ' The secondary bar fills the lower half of the main bar: with height 0.13
                        ' it starts at 0.065 and is 0.065 tall.
                        .Top = l.Top + (l.Height / 2)
                        .Left = IIf(labelS >= 0, reportSafe(s + 0.05), s)
                        ' Example with main width 1.0: both tails give Left s+0.05 and width 0.9;
                        ' left tail only gives s+0.05 and 0.95; right tail only gives s and 0.9.
                        .Width = IIf(labelE >= 0, l.Width - 0.1, IIf(labelS >= 0, l.Width - 0.05, l.Width))
                        .Height = l.Height / 2
                        .LineColor = intToColor(secondaryColor)
                        .BackColor = intToColor(secondaryColor)
                        .BringToFront()
                    End With
                End If
            End If

            ' At 0% perDate equals start, so the strip would have zero width and is not shown.
            If persCompPosn > s Then
                If u.OverrideBlank(item("showPercentCompleteBar"), True) Then
                    m.Visible = True
                    m.BringToFront()
                    m.Left = reportSafe(s)
                    m.Width = persCompPosn - s

                    ' With tails the strip uses a fixed color integer through intToColor;
                    ' otherwise it is black.
                    m.BackColor = IIf(showTails, intToColor(8449476), Drawing.Color.Black)
                    m.LineColor = IIf(showTails, intToColor(8449476), Drawing.Color.Black)
                End If
            End If
        End If

        ' Every row that gets past the display, null and window checks reports True, even a
        ' milestone drawn without a Picture1 control.
        Return True

    End Function

    ''' <summary>
    ''' sender is the detail section, accessed late-bound. Because separators are sent to back after
    ''' the today line and blockouts, they end up behindmost, with the today line and blockouts next
    ''' and the bars in front.
    ''' </summary>
    Protected Sub detailBeforePrintHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim line As GrapeCity.ActiveReports.SectionReportModel.Line
        Dim ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl

        ' keep the today line and the blockouts behind the bars
        For Each ctl In sender.Controls
            If ctl.Tag = "GANTTToday" Then ctl.SendToBack()
            If ctl.Tag = "GANTTBlockout" Then ctl.SendToBack()
        Next

        ' stretch the separators over the full height of the section
        For Each sepCtl As GrapeCity.ActiveReports.SectionReportModel.ARControl In sender.Controls
            If sepCtl.Tag = "GANTTSep" Then
                line = sepCtl
                ' The detail section may have grown to fit its content, so each separator is
                ' stretched to the section's current height every time it prints.
                line.Y2 = sender.Height
                line.SendToBack()
            End If
        Next
    End Sub

    ' don't allow client to overrun the panel "innards".
    Private Function reportSafe(ByVal val As Single) As Single
        If val < -800 Then Return -800
        If val > 800 Then Return 800

        Return val
    End Function

    ''' <summary>
    ''' For example, 90 scale units become 0.5 inches.
    ''' </summary>
    Private Function scaleToInches(ByVal val As Double) As Single
        Return val / SCALE_MULTIPLIER
    End Function

    ''' <summary>
    ''' Maps a scale position to an inch left edge relative to hardLeft and scaleLeft, then clamps
    ''' it.
    ''' </summary>
    Private Function getCtlLeft(ByVal val As Double) As Single
        Return reportSafe(hardLeft + (scaleToInches(val) - scaleLeft))
    End Function

    ''' <summary>
    ''' Finds the minor item containing barStart and interpolates by day within it. Example: item
    ''' from day D to D+7 at positions 180 to 432 and barStart D+2 give 180 + 252*2/7 = 252, which
    ''' is 1.4 inches before the hardLeft and scaleLeft shift.
    ''' </summary>
    Private Function getBarLeft(ByVal barStart As Date, Optional ByVal snap As Boolean = False, Optional defaultHardRight As Boolean = True) As Single
        If minorScale.Length = 0 Then Return hardLeft

        If Not defaultHardRight Then
            If CType(minorScale(minorScale.Length - 1)("endDate"), Date).Date < barStart.Date Then
                Return -1
            End If
        End If

        Dim counter As Integer = 0

        ' Go until we find a date larger than the barStart.  If we never find one, don't adjust.
        While counter < minorScale.Length
            ' Stops at the first item starting after barStart, so the item before it is the one
            ' containing barStart.
            If CType(minorScale(counter)("startDate"), Date).Date > barStart.Date Then
                Exit While
            End If

            counter += 1
        End While

        ' if the first one is adjusted (first visible DayScale date is barStart's date) don't adjust the bar...
        If counter = 0 Then
            ' barStart before the first item pins the bar to hardLeft.
            Return reportSafe(hardLeft)
        ElseIf counter >= minorScale.Length Then
            ' When every item starts on or before barStart, the result is the last item's end,
            ' even if barStart lies inside that last item.
            Return reportSafe(hardLeft + (scaleToInches(u.OverrideBlank(minorScale(minorScale.Length - 1)("endPosn"), 0R)) - scaleLeft))
        End If

        ' pull the one before the marker (the start of the DayScale column)
        Dim ht As ASObject = minorScale(counter - 1)

        ' pull the starting posn of the dayScale
        Dim startPosn As Double = u.OverrideBlank(ht("startPosn"), 0R)

        ' allow client to request just integrating this as is, without an adjustment.
        If snap = True Then
            Return reportSafe(hardLeft + (scaleToInches(startPosn) - scaleLeft))
        End If

        ' total number of pixels encompassed by the dayScale
        Dim posnSpan As Double = u.OverrideBlank(ht("endPosn"), 0R) - startPosn
        ' total number of days encompassed by the dayScale
        Dim dayDiff As Integer = DateDiff(DateInterval.Day, CType(ht("startDate"), Date).Date, CType(ht("endDate"), Date).Date)
        ' number of days this bar self ("DayScale item") begins after the beginning of the dayScale delta
        Dim dayScaleDiff As Integer = DateDiff(DateInterval.Day, CType(ht("startDate"), Date).Date, barStart.Date)
        ' if we're talking about a single day scale, no need to do the fancy shift math...
        If dayDiff = 0 Then Return reportSafe(hardLeft + (scaleToInches(startPosn) - scaleLeft))

        Dim pct As Double = dayScaleDiff / dayDiff
        Return reportSafe(hardLeft + (scaleToInches(startPosn + posnSpan * pct) - scaleLeft))
    End Function

    ''' <summary>
    ''' Mirrors getBarLeft from the right. It walks back to the last item ending by the day after
    ''' barEnd, uses the item after it, and interpolates back from that item's endPosn.
    ''' </summary>
    Private Function getBarRight(ByVal barEnd As Date, Optional ByVal snap As Boolean = False) As Single
        If minorScale.Length = 0 Then Return reportSafe(hardLeft)

        Dim counter As Integer = minorScale.Length - 1

        ' Go until we find a date smaller than the barEnd.  If we never find one, don't adjust.
        While counter >= 0
            ' The AddDays(1) makes the bar cover the whole of its end day. An item that ends at
            ' midnight after barEnd counts as already covered.
            If CType(minorScale(counter)("endDate"), Date).Date <= barEnd.Date.AddDays(1) Then
                Exit While
            End If

            counter -= 1
        End While

        ' if the last one is adjusted (last day of visible DayScale is the barEnd date), don't adjust the bar...
        If counter >= minorScale.Length - 1 Then
            ' Also taken when the last item ends by the day after barEnd, so the bar stops at the
            ' chart's right edge.
            Return reportSafe(hardLeft + (scaleToInches(u.OverrideBlank(minorScale(minorScale.Length - 1)("endPosn"), 0R)) - scaleLeft))
        End If

        ' pull the one after the marker (the end of the dayScale column)
        Dim ht As ASObject = minorScale(counter + 1)

        ' pull the ending posn of the dayScale
        Dim endPosn As Double = u.OverrideBlank(ht("endPosn"), 0R)

        ' allow client to request just integrating this as is, without an adjustment.
        If snap = True Then
            Return reportSafe(hardLeft + (scaleToInches(endPosn) - scaleLeft))
        End If

        ' total number of pixels encompassed by the dayScale
        Dim posnSpan As Double = endPosn - u.OverrideBlank(ht("startPosn"), 0R)
        ' total number of days encompassed by the dayScale
        Dim dayDiff As Integer = DateDiff(DateInterval.Day, CType(ht("startDate"), Date).Date, CType(ht("endDate"), Date).Date)
        ' number of days this bar self ("DayScale item") ends before the end of the dayScale delta
        Dim dayScaleDiff As Integer = DateDiff(DateInterval.Day, barEnd.Date.AddDays(1), CType(ht("endDate"), Date).Date)

        ' if we're talking about a single day scale, no need to do the math...
        ' return this straight
        If dayDiff = 0 Then Return reportSafe(hardLeft + (scaleToInches(endPosn) - scaleLeft))

        ' Example: item D to D+7 at 180 to 432 and barEnd D+3 give dayScaleDiff 3 and pct 3/7, so
        ' the edge is 432 - 108 = 324, the end of the fourth 36-unit day.
        Dim pct As Double = dayScaleDiff / dayDiff

        Return reportSafe(hardLeft + (scaleToInches(endPosn - posnSpan * pct) - scaleLeft))

    End Function

    ''' <summary>
    ''' Same search as getBarRight. The end is then moved left by the calendar days the working-day
    ''' duration does not cover, times the span of the chosen minor item.
    ''' </summary>
    Private Function getBarRightExcludeWeekend(ByVal barStart As Date, ByVal barEnd As Date, ByVal weekDayDuration As Long) As Single
        Dim counter As Integer = minorScale.Length - 1

        ' Go until we find a date smaller than the barEnd.  If we never find one, don't adjust.
        While counter >= 0
            If CType(minorScale(counter)("endDate"), Date).Date <= barEnd.Date.AddDays(1) Then
                Exit While
            End If

            counter -= 1
        End While
        ' if the last one is adjusted (last day of visible DayScale is the barEnd date), don't adjust the bar...
        If counter >= minorScale.Length - 1 Then
            Return reportSafe(hardLeft + (scaleToInches(u.OverrideBlank(minorScale(minorScale.Length - 1)("endPosn"), 0R)) - scaleLeft))
        End If

        ' pull the one after the marker (the end of the dayScale column)
        Dim ht As ASObject = minorScale(counter + 1)

        ' pull the ending posn of the dayScale
        Dim endPosn As Double = u.OverrideBlank(ht("endPosn"), 0R)
        ' total number of pixels encompassed by the dayScale
        Dim pixelPerDay As Double = endPosn - u.OverrideBlank(ht("startPosn"), 0R)
        ' total number of days encompassed by the dayScale
        Dim dayDiff As Integer = DateDiff(DateInterval.Day, CType(ht("startDate"), Date).Date, CType(ht("endDate"), Date).Date)
        ' number of days this bar self ("DayScale item") is from the barEnd to dayscale delta
        Dim dayScaleDiff As Integer = DateDiff(DateInterval.Day, barEnd.Date.AddDays(1), CType(ht("endDate"), Date).Date)
        ' number of days this bar self ("DayScale item") is from the  original bar Total duration difference
        Dim weekEndDayDiff As Long = DateDiff(DateInterval.Day, barStart, barEnd)
        ' Example: 4 calendar days between start and end with a duration of 2 give daysSync 2.
        ' With 36-unit daily items the end moves 72 units left.
        Dim daysSync As Integer = weekEndDayDiff - weekDayDuration

        Dim offsetPosition As Double = endPosn - daysSync * pixelPerDay
        Dim pct As Double = dayScaleDiff / dayDiff

        Return reportSafe(hardLeft + (scaleToInches(offsetPosition - pixelPerDay * pct) - scaleLeft))

    End Function

    ''' <summary>
    ''' ByRef replaces the caller's variable with a new table. The columns match the keys
    ''' renderDataPoint reads, plus label, id and level, which nothing here reads.
    ''' </summary>
    Public Shared Sub createDataTable(ByRef dt As DataTable)
        dt = New DataTable

        With dt.Columns
            .Add("start", GetType(Date))
            .Add("end", GetType(Date))
            .Add("percComp", GetType(Long))
            .Add("duration", GetType(Long))
            .Add("label", GetType(String))
            .Add("displayName", GetType(String))
            .Add("id", GetType(String))
            .Add("level", GetType(Integer))
            .Add("color", GetType(Integer))
            .Add("secondaryColor", GetType(Integer))
            .Add("display", GetType(Boolean))
            .Add("barHeight", GetType(Double))
            .Add("showSummaryTails", GetType(Boolean))
            .Add("showPercentCompleteBar", GetType(Boolean))
        End With
    End Sub

    ''' <summary>
    ''' Adds one row per item. The columns must already exist, as from createDataTable plus any
    ''' extra columns named in additionalColumns.
    ''' </summary>
    Public Shared Sub fillDataTable(ByRef dt As DataTable, ByVal data As Array, Optional ByVal additionalColumns As String = "")
        Dim utl As New GALTEVIO.Framework.Utilities,
            dr As DataRow,
            ht As ASObject

        For i As Integer = 0 To data.Length - 1
            ht = data(i)
            dr = dt.NewRow

            dr.BeginEdit()

            dr("start") = utl.DBDateValue(ht("start"))
            dr("end") = utl.DBDateValue(ht("end"))
            dr("percComp") = utl.OverrideBlank(ht("percComp"), 0)
            dr("duration") = utl.OverrideBlank(ht("duration"), 0)
            dr("label") = utl.OverrideBlank(ht("label"))
            dr("displayName") = utl.OverrideBlank(ht("displayName"))
            dr("id") = utl.OverrideBlank(ht("id"))
            dr("level") = utl.OverrideBlank(ht("level"), 0)
            dr("color") = utl.OverrideBlank(ht("color"), 0)
            dr("secondaryColor") = utl.OverrideBlank(ht("secondaryColor"), 0)
            dr("display") = utl.OverrideBlank(ht("display"), True)
            dr("barHeight") = utl.OverrideBlank(ht("barHeight"), 0R, "", 2)
            dr("showSummaryTails") = utl.OverrideBlank(ht("showSummaryTails"), False)
            dr("showPercentCompleteBar") = utl.OverrideBlank(ht("showPercentCompleteBar"), True)

            ' additionalColumns is pipe-separated, as in "owner|phase". Each name is copied from
            ' the item's nested itemData into a column of the same name, and items without
            ' itemData leave those columns unset.
            If additionalColumns.Length > 0 Then
                Dim arCol As String() = additionalColumns.Split("|"c), ht1 As ASObject
                For Each col As String In arCol
                    ht1 = ht("itemData")
                    If Not ht1 Is Nothing Then
                        dr(col) = ht1(col)
                    End If
                Next
            End If

            dr.EndEdit()

            dt.Rows.Add(dr)
        Next
    End Sub

    ' handles framework piping.
    Public Shared Sub setRptProperties(ByRef dt As DataTable,
                                       ByVal rpt As Object,
                                       ByVal startDate As Date,
                                       ByVal endDate As Date,
                                       ByVal majorScale As Array,
                                       ByVal minorScale As Array,
                                       Optional ByVal indentWidth As Single = 0.1,
                                       Optional ByVal zoomLevel As String = "WEEK",
                                       Optional ByVal showWeekend As Integer = 1)
        ' rpt is late-bound, so the object must expose all these members at run time or the call
        ' fails when executed. indentWidth is not a GANTTCore field, so the target is the report,
        ' not this class.
        With rpt
            .DataSource = dt
            .startDate = startDate
            .endDate = endDate
            .indentWidth = indentWidth
            .majorScale = majorScale
            .minorScale = minorScale
            .zoomLevel = zoomLevel
            .showWeekend = showWeekend
        End With
    End Sub

    ''' <summary>
    ''' Maps a zoom constant to its display word. Any other string gives an empty result.
    ''' </summary>
    Public Shared Function getZoomText(ByVal zoom As String) As String
        Select Case zoom
            Case ZOOM_YEAR
                Return "Years"
            Case ZOOM_QUARTER
                Return "Quarter"
            Case ZOOM_MONTH
                Return "Months"
            Case ZOOM_WEEK
                Return "Weeks"
            Case ZOOM_DAY
                Return "Days"
            Case ZOOM_HOUR
                Return "Hours"
        End Select

        Return ""
    End Function

End Class
End Namespace
