' Lays out a calendar page as an ActiveReports section report from caller-filled arrays of header,
' day, event and hour-label objects whose positions are given in a source space of calWidth by
' calHeight. ReportStart scales every item into the detail section through calcHorizontal and
' calcVertical. Headers are registered by date in htHeaders, day boxes then store their scaled
' height on the matching header, and events are hidden when they overflow a header flagged with a
' more button. Hour lines span the widest day box, and an optional legend fills two subreports.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.IO
Imports System.Drawing

Public Class rptCalendar
    Inherits ActiveReportBase

    ''' <summary>
    ''' Caller must set events, days and headers before the report runs, because ReportStart reads
    ''' their Length without a null check; hourLabels alone may be Nothing.
    ''' </summary>
    Public events As Array
    Public days As Array
    Public headers As Array
    Public hourLabels As Array
    ''' <summary>
    ''' calHeight and calWidth are the source extents that item coordinates are divided by. A zero
    ''' value yields infinite or NaN positions rather than an error.
    ''' </summary>
    Public calHeight As Single
    Public calWidth As Single
    Public headerLabel As String = ""
    Public includeColors As Boolean = True
    Public includeLegend As Boolean = False
    Public colorTypes As Array
    Public calendarColors As Array
    ''' <summary>
    ''' Given in source units: hour labels are compared to it unscaled, while the all-day line is
    ''' drawn at its scaled value.
    ''' </summary>
    Public allDayAreaHeight As Single
    Private detailHeight As Single
    ''' <summary>
    ''' Target width of the drawing area in report units; calcHorizontal maps calWidth onto it.
    ''' </summary>
    Private Const detailWidth As Integer = 10
    ''' <summary>
    ''' Keyed by each header's "date" value. It is filled from headers, updated from days and read
    ''' for events, so that loop order must be kept.
    ''' </summary>
    Private htHeaders As Hashtable

    ''' <summary>
    ''' Per-date record of a header's scaled top, its more-button flag and the scaled height of the
    ''' matching day box, used to clip events.
    ''' </summary>
    Private Class headerObject
        Private _top As Single
        Private _height As Single
        Private _moreButton As Boolean
        Public ReadOnly Property top() As Single
            Get
                Return _top
            End Get
        End Property
        ''' <summary>
        ''' Starts at zero and is only set by setHeaderObjectHeight, so a header with no matching
        ''' day clips every event below its top.
        ''' </summary>
        Public Property height() As Single
            Get
                Return _height
            End Get
            Set(ByVal Value As Single)
                _height = Value
            End Set
        End Property
        Public ReadOnly Property moreButton() As Boolean
            Get
                Return _moreButton
            End Get
        End Property
        Public Sub New(ByVal top As Single, ByVal moreButton As Boolean)
            Me._top = top
            Me._moreButton = moreButton
        End Sub
    End Class

    Private Sub rptCalendar_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Dim header As Object, day As Object, eventItem As Object
        Dim headerControl As SectionReportModel.TextBox, dayControl As Shape, eventControl As SectionReportModel.TextBox
        Dim maxWidth As Single
        showLogo = False
        setLayout(Nothing, localize("|0|Calendar|"), 1, headerLabel, 1, Nothing, "")
        ' Height left for the grid after the page header, page footer and a fixed 1.5 are taken
        ' from 8.5; for example, a 0.75 header and 0.5 footer give 5.75.
        detailHeight = CSng(8.5 - Me.PageHeader1.Height - Me.PageFooter1.Height - 1.5)
        Detail1.Height = detailHeight
        htHeaders = New Hashtable
        For iX As Long = 0 To headers.Length - 1
            header = headers(iX)
            headerControl = New SectionReportModel.TextBox
            With headerControl
                .Left = calcHorizontal(header("x"))
                .Top = calcVertical(header("y"))
                .Height = calcVertical(header("height"))
                .Width = calcHorizontal(header("width"))
                .Text = header("label")
                .Alignment = TextAlignment.Center
                .CanGrow = False
                .CanShrink = False
                addControlStyle(headerControl, "font-size", "7pt")
                addControlStyle(headerControl, "font-weight", "bold")
                ' Hashtable.Add throws on a duplicate or null date, so each header needs a
                ' distinct, non-null date.
                htHeaders.Add(header("date"), New headerObject(.Top, header("moreButton")))
            End With
            Detail1.Controls.Add(headerControl)
            If header("moreButton") Then
                createMoreButton(header("x"), header("y"), Detail1)
            End If
        Next
        ' Tracks the right edge of the widest day box so hour and all-day lines run exactly across
        ' the grid.
        maxWidth = 0.0!
        For iX As Integer = 0 To days.Length - 1
            day = days(iX)
            dayControl = New Shape
            With dayControl
                .Left = calcHorizontal(day("x"))
                .Top = calcVertical(day("y"))
                .Height = calcVertical(day("height"))
                .Width = calcHorizontal(day("width"))
                .Border.Style = BorderLineStyle.ThickSolid
                .Style = ShapeType.Rectangle
                ' Must run before the events loop, since showEvent compares against the height
                ' stored here.
                setHeaderObjectHeight(day)
                If .Left + .Width > maxWidth Then maxWidth = .Left + .Width
            End With
            Detail1.Controls.Add(dayControl)
        Next
        For iX As Integer = 0 To events.Length - 1
            eventItem = events(iX)
            ' Events overflowing a more-button header are left out entirely, not drawn clipped.
            If showEvent(eventItem) Then
                eventControl = New SectionReportModel.TextBox
                With eventControl
                    .Left = calcHorizontal(eventItem("x"))
                    .Top = calcVertical(eventItem("y"))
                    .Height = calcVertical(eventItem("height"))
                    .Width = calcHorizontal(eventItem("width"))
                    .Text = eventItem("name")
                    .CanGrow = False
                    .CanShrink = False
                    addControlStyle(eventControl, "font-size", "7pt")
                    .Border.Style = BorderLineStyle.Solid
                    .Border.Color = System.Drawing.Color.Gray
                    If includeColors Then
                        addControlStyle(eventControl, "color", eventItem("textColor"))
                        .BackColor = ColorTranslator.FromHtml(eventItem("color"))
                    End If
                End With
                Detail1.Controls.Add(eventControl)
                If includeColors Then
                    ' Added after the event box, so the colored strip is drawn on top of it.
                    createColor2Box(eventControl.Left, eventControl.Top, eventControl.Width, eventControl.Height, eventItem("color2"))
                End If
            End If
        Next
        If Not hourLabels Is Nothing Then
            ' Uses non-short-circuit And, so both conditions are always evaluated; the all-day
            ' line and label appear only when there are hour labels and a positive all-day area.
            If hourLabels.Length > 0 And allDayAreaHeight > 0 Then
                Dim allDayLine As New Line
                With allDayLine
                    .X1 = 0
                    .X2 = maxWidth
                    .Y1 = calcVertical(allDayAreaHeight)
                    .Y2 = calcVertical(allDayAreaHeight)
                    .LineColor = Drawing.Color.LightGray
                End With
                Me.Detail1.Controls.Add(allDayLine)
                ' Sent to the back so grid lines sit behind day boxes and events.
                allDayLine.SendToBack()
                Dim allDayLabel As New SectionReportModel.Label
                With allDayLabel
                    .Left = 0
                    ' Position and size are given in source units and scaled like everything else,
                    ' so the label moves with calHeight and calWidth.
                    .Top = calcVertical(20)
                    .Height = calcVertical(50)
                    .Width = calcHorizontal(150)
                    .Text = localize("|0|All Day|")
                    addControlStyle(allDayLabel, "font-size", "5pt")
                End With
                Detail1.Controls.Add(allDayLabel)
            End If
            For iX As Integer = 0 To hourLabels.Length - 1
                Dim hour As Object = hourLabels(iX)
                ' Hours inside the all-day band are skipped; both sides are unscaled source
                ' values.
                If hour("y") >= allDayAreaHeight Then
                    Dim labelControl As New SectionReportModel.Label
                    With labelControl
                        .Left = calcHorizontal(hour("x"))
                        .Top = calcVertical(hour("y"))
                        .Height = calcVertical(hour("height"))
                        .Width = calcHorizontal(hour("width"))
                        .Text = hour("label")
                        .WrapMode = WrapMode.NoWrap
                        addControlStyle(labelControl, "font-size", "5pt")
                    End With
                    Detail1.Controls.Add(labelControl)
                    Dim hourLine As New Line
                    With hourLine
                        .X1 = 0
                        .X2 = maxWidth
                        .Y1 = labelControl.Top
                        .Y2 = labelControl.Top
                        .LineColor = Drawing.Color.LightGray
                    End With
                    Me.Detail1.Controls.Add(hourLine)
                    hourLine.SendToBack()
                End If
            Next
        End If
        ' calendarColors and colorTypes are read only here, so they may stay Nothing when the
        ' legend is off.
        If includeLegend Then
            Me.ReportFooter1.Visible = True
            Dim dRow As DataRow
            Dim colorTable As DataTable = New DataTable
            colorTable.Columns.Add(New DataColumn("color"))
            colorTable.Columns.Add(New DataColumn("label"))
            For iX As Integer = 0 To calendarColors.Length - 1
                dRow = colorTable.NewRow
                dRow("color") = calendarColors(iX)("color")
                dRow("label") = calendarColors(iX)("label")
                colorTable.Rows.Add(dRow)
            Next iX
            Dim rDLC As New rptCalendarLegend()
            rDLC.DataSource = colorTable
            rDLC.title = "Calendar Colors"
            srCalendars.Report = rDLC
            Dim typeTable As New DataTable
            typeTable.Columns.Add(New DataColumn("color"))
            typeTable.Columns.Add(New DataColumn("label"))
            For iX As Integer = 0 To colorTypes.Length - 1
                dRow = typeTable.NewRow
                dRow("color") = colorTypes(iX)("TypeColor")
                dRow("label") = colorTypes(iX)("TypeName")
                typeTable.Rows.Add(dRow)
            Next
            Dim rDTC As New rptCalendarLegend()
            rDTC.DataSource = typeTable
            rDTC.title = "Calendar Type Colors"
            srColorTypes.Report = rDTC
        End If
    End Sub

    ''' <summary>
    ''' Draws a narrow secondary-color strip inside the event's right edge. The strip is 0.1 wide,
    ''' ends 0.03 from the right edge and is inset 0.03 at top and bottom. For an event at left 2,
    ''' width 1, the strip spans 2.87 to 2.97.
    ''' </summary>
    Private Sub createColor2Box(ByVal left As Single, ByVal top As Single, _
                                ByVal width As Single, ByVal height As Single, _
                                ByVal color2 As String)
        Dim eventBox As Shape
        ' Black in this exact string form means no strip; other spellings of black still draw one.
        If color2 = "#000000" Then Exit Sub
        eventBox = New Shape
        With eventBox
            .Left = CSng(left + width - 0.13)
            .Top = CSng(top + 0.03)
            .Height = CSng(height - 0.06)
            .Width = 0.1
            .Border.Style = BorderLineStyle.None
            .Style = ShapeType.Rectangle
            .BackColor = System.Drawing.ColorTranslator.FromHtml(color2)
        End With
        Detail1.Controls.Add(eventBox)
    End Sub

    ''' <summary>
    ''' Linear scale from source units to report units; with calWidth 1000, a value of 500 maps to
    ''' 5.
    ''' </summary>
    Private Function calcHorizontal(ByVal val As Single) As Single
        Return (val / calWidth) * detailWidth
    End Function

    ''' <summary>
    ''' Same scaling vertically against detailHeight, so it must be called only after detailHeight
    ''' is set; with calHeight 800 and detailHeight 6, 400 maps to 3.
    ''' </summary>
    Private Function calcVertical(ByVal val As Single) As Single
        Return (val / calHeight) * detailHeight
    End Function

    Private Sub createMoreButton(ByVal x As Single, ByVal y As Single, ByVal section As SectionReportModel.Section)
        Dim imageFile As String
        Dim buttonImage As SectionReportModel.Picture
        ' The CommonFilePath app setting, when non-empty, takes precedence over rootPath as the
        ' base folder for the arrow image.
        If Len(m.GetAppSetting("CommonFilePath")) > 0 Then
            imageFile = m.EndsWith(m.GetAppSetting("CommonFilePath"), "\") & "images\sort_dn.gif"
        Else
            imageFile = m.EndsWith(rootPath, "\") & "images\sort_dn.gif"
        End If
        ' If the image file is missing, no button is drawn and no error is raised.
        If m.FileExists(imageFile) Then
            buttonImage = New SectionReportModel.Picture
            With buttonImage
                ' Reading all bytes into memory means the image does not keep the file open.
                .Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(imageFile)))
                .Visible = True
                .SizeMode = SectionReportModel.SizeModes.Clip
                .PictureAlignment = SectionReportModel.PictureAlignment.TopLeft
                ' Offsets the icon 0.01 from the header's scaled top-left corner.
                .Left = calcHorizontal(x) + 0.01
                .Top = calcVertical(y) + 0.01
            End With
            section.Controls.Add(buttonImage)
        End If
    End Sub

    ''' <summary>
    ''' For a more-button header, hides the event when its scaled bottom passes the header's top
    ''' plus the day height. For example, with header top 1.0 and day height 2.0, an event at 2.5
    ''' with height 0.75 ends at 3.25 and is hidden. Events with unknown dates are always shown.
    ''' </summary>
    Private Function showEvent(ByVal eventItem As ASObject) As Boolean
        Dim tops As headerObject
        Dim thisTop As Single, thisBottom As Single
        If htHeaders.Contains(eventItem("date")) Then
            tops = htHeaders(eventItem("date"))
            If tops.moreButton Then
                thisTop = calcVertical(eventItem("y"))
                ' Despite its name, this holds the event's scaled height; adding it to thisTop
                ' gives the bottom.
                thisBottom = calcVertical(eventItem("height"))
                If thisTop + thisBottom > tops.top + tops.height Then Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' When several days share a date, the last one processed sets the height; days whose date has
    ''' no header are ignored.
    ''' </summary>
    Private Sub setHeaderObjectHeight(ByVal dayItem As ASObject)
        Dim myHeader As headerObject
        If htHeaders.Contains(dayItem("date")) Then
            myHeader = htHeaders(dayItem("date"))
            myHeader.height = calcVertical(dayItem("height"))
        End If
    End Sub

End Class
