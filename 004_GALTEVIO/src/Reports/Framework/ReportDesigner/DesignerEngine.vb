' Builds a GrapeCity ActiveReports section report at run time from a layout stored in the
' database. newReport loads page settings, sections and items through three stored procedures into
' a LayoutReport. generateReport then turns each layout section into a report section, and
' createControl turns each layout item into a control. Sub-report items build their own nested
' report from the layout sections whose reportTag matches. They can also add summary-task and task
' group bands, whose Format handlers adjust those bands while printing. Built sections,
' sub-reports and per-control layout items are kept in hashtables so callers can find them by name
' afterwards.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework.ReportDesigner.DesignerEngine
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.IO
Imports GALTEVIO.Reports.Framework.ReportDesigner
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing

Namespace Reports.Framework.ReportDesigner
''' <summary>
''' Each instance holds the state of one built report. Calling newReport again replaces the report,
''' the layout and the lookup tables, but the control-name counter in createControl keeps counting.
''' </summary>
Public Class DesignerEngine

    '============================================================================================
    ' Constants
    '============================================================================================

    ' Sections
    Public Const SECTION_REPORT_HEADER = "ReportHeader"
    ''' <summary>
    ''' These section names are compared case-sensitively with LayoutSection.type as read from the
    ''' layout tables. The Sub* values are only matched inside createSubReport, so the main report
    ''' never receives those sections directly.
    ''' </summary>
    Public Const SECTION_REPORT_FOOTER = "ReportFooter"
    Public Const SECTION_PAGE_HEADER = "PageHeader"
    Public Const SECTION_PAGE_FOOTER = "PageFooter"
    Public Const SECTION_DETAIL = "Detail"
    Public Const SECTION_GROUP_HEADER = "GroupHeader"
    Public Const SECTION_GROUP_FOOTER = "GroupFooter"
    Public Const SECTION_SUB_HEADER = "SubHeader"
    Public Const SECTION_SUB_FOOTER = "SubFooter"
    Public Const SECTION_SUB_DETAIL = "SubDetail"

    ' Control types
    Public Const CONTROL_TYPE_LABEL = "label"
    ''' <summary>
    ''' Control type names are compared with the lowercased LayoutItem.type, so stored types may be
    ''' written in any case.
    ''' </summary>
    Public Const CONTROL_TYPE_HYPERLINK = "hyperlink"
    Public Const CONTROL_TYPE_FIELD = "field"
    Public Const CONTROL_TYPE_RICH_TEXT = "richtext"
    Public Const CONTROL_TYPE_NUMBER_FIELD = "numberfield"
    Public Const CONTROL_TYPE_LINE = "line"
    Public Const CONTROL_TYPE_SHAPE = "shape"
    Public Const CONTROL_TYPE_IMAGE = "image"
    Public Const CONTROL_TYPE_BARCODE = "barcode"
    Public Const CONTROL_TYPE_SUB_REPORT = "subreport"
    Public Const CONTROL_TYPE_SUMMARY_FIELD = "summaryfield"
    Public Const CONTROL_TYPE_PAGE_NUMBER = "pagenumber"
    Public Const CONTROL_TYPE_TOTAL_PAGES = "totalpages"
    Public Const CONTROL_TYPE_DATE_PRINTED = "dateprinted"

    ''' <summary>
    ''' Fallbacks used by getFont when the stored family or size is blank, and by the group labels
    ''' when the sub-report config gives no fontFamily.
    ''' </summary>
    Private Const DEFAULT_FONT = "Arial"
    Private Const DEFAULT_FONT_SIZE As Int16 = 8

    ''' <summary>
    ''' Compared with the lowercased LayoutItem.dataType in setOutputFormat. A match returns the "d"
    ''' format before any number formatting is considered.
    ''' </summary>
    Private Const DATA_TYPE_DATE = "date"

    '============================================================================================
    ' Attributes
    '============================================================================================

    Private _report As DesignerActiveReportBase
    ''' <summary>
    ''' _report and _layout stay Nothing until newReport runs, so the report and layout properties
    ''' return Nothing before that call.
    ''' </summary>
    Private _layout As LayoutReport
    ''' <summary>
    ''' Maps a sub-report's reportTag to its SubReport control. The first control built for a tag is
    ''' the one kept.
    ''' </summary>
    Private _subReports As New Hashtable
    ''' <summary>
    ''' Maps a section name to the built report section across the main report and every nested
    ''' sub-report. When two sections share a name, only the first is kept.
    ''' </summary>
    Private _sections As New Hashtable

    ''' <summary>
    ''' Runs the layout stored procedures. Its parameter list is cleared before each call because
    ''' the same instance serves all three loads.
    ''' </summary>
    Private d As GALTEVIO.Framework.DAL
    ''' <summary>
    ''' Collects error messages. It stays Nothing with the one-argument constructor, so every error
    ''' path then just returns False.
    ''' </summary>
    Private ro As GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' layoutKey and entity are set by newReport and sent as the parameters of sptLayoutReportGet.
    ''' </summary>
    Private layoutKey As Int64
    Private entity As String = ""
    ''' <summary>
    ''' Helper whose OverrideNull, OverrideBlank and DBBool calls convert database and control
    ''' values throughout the loaders and handlers.
    ''' </summary>
    Private u As New GALTEVIO.Framework.Utilities

    '----------------------------------------------------------------------------
    ' Report sections
    '----------------------------------------------------------------------------

    Private _reportHeaderSection As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    ''' <summary>
    ''' Typed references to the main report's built sections. generateReport fills them by checking
    ''' the runtime type of each section it adds.
    ''' </summary>
    Private _reportFooterSection As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private _pageHeaderSection As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private _pageFooterSection As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private _detailSection As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Group bands of a sub-report built with GroupTasks. Because these fields are WithEvents,
    ''' assigning them in createSubReport attaches the Format handlers below. Each later assignment
    ''' moves the handlers to the newest sub-report's bands.
    ''' </summary>
    Private WithEvents summaryTaskHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents summaryTaskFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents taskHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents taskFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter


    ''' <summary>
    ''' Maps a control name to the LayoutItem it was built from. taskHeader_Format reads the
    ''' designed position and width back from here when indenting.
    ''' </summary>
    Private _controlLayoutProperties As New Hashtable

    ''' <summary>
    ''' Leaves ro unset, so the load and generate methods return False without recording errors.
    ''' </summary>
    Public Sub New(ByRef d As GALTEVIO.Framework.DAL)
        Me.d = d
    End Sub
    ''' <summary>
    ''' With ro supplied, load and build failures are recorded through ro.appendError before the
    ''' methods return False.
    ''' </summary>
    Public Sub New(ByRef d As GALTEVIO.Framework.DAL, ByVal ro As GALTEVIO.Framework.RemoteObjectHandler)
        Me.d = d
        Me.ro = ro
    End Sub

    ' PROPERTIES 

    Public ReadOnly Property report() As DesignerActiveReportBase
        Get
            ' Nothing until newReport has run. After a failed load it holds the empty
            ' DesignerActiveReportBase created at the start of newReport.
            Return _report
        End Get
    End Property

    Public ReadOnly Property layout() As LayoutReport
        Get
            Return _layout
        End Get
    End Property

    Public ReadOnly Property subReports() As Hashtable
        Get
            Return _subReports
        End Get
    End Property

    Public ReadOnly Property sections() As Hashtable
        Get
            Return _sections
        End Get
    End Property

    Public ReadOnly Property reportHeaderSection() As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Get
            Return _reportHeaderSection
        End Get
    End Property

    Public ReadOnly Property reportFooterSection() As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Get
            Return _reportFooterSection
        End Get
    End Property

    Public ReadOnly Property pageHeaderSection() As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Get
            Return _pageHeaderSection
        End Get
    End Property

    Public ReadOnly Property pageFooterSection() As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Get
            Return _pageFooterSection
        End Get
    End Property

    Public ReadOnly Property detailSection() As GrapeCity.ActiveReports.SectionReportModel.Detail
        Get
            Return _detailSection
        End Get
    End Property

    Public ReadOnly Property controlLayoutProperties() As Hashtable
        Get
            Return _controlLayoutProperties
        End Get
    End Property

    '============================================================================================
    ' Functions - Public
    '============================================================================================

    Public Function newReport(ByVal entity As String, ByVal layoutKey As Int64) As Boolean
        ' The report, the sub-report, sections and controlLayoutProperties tables and the layout
        ' are replaced here.
        Me.entity = entity
        Me.layoutKey = layoutKey

        _report = New DesignerActiveReportBase()
        _subReports = New Hashtable()
        _sections = New Hashtable()
        _controlLayoutProperties = New Hashtable()
        _layout = New LayoutReport()

        ' Loading must finish before generation, because generateReport reads paper settings,
        ' sections and items only from _layout. When any load step fails, generateReport is not
        ' called.
        If loadLayoutReport() = False Then
            Return False
        Else
            Return generateReport()
        End If

    End Function

    ''' <summary>
    ''' Adds ctl to the section and remembers its layout item under the control's name. A Nothing
    ''' control, as returned for unknown types or images without data, is skipped. A name already in
    ''' the table keeps its first LayoutItem.
    ''' </summary>
    Public Sub addControl(ByVal reportSection As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl, Optional ByVal props As LayoutItem = Nothing)

        If Not ctl Is Nothing Then

            reportSection.Controls.Add(ctl)

            If Not props Is Nothing Then
                If Not _controlLayoutProperties.Contains(ctl.Name) Then _controlLayoutProperties.Add(ctl.Name, props)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Chooses the control kind from props.type and gives every control a name of the form
    ''' type_counter, writing it into props.name before the specific builder reads it. For example,
    ''' type "Field" with dataField "CF_Notes" and the counter at 4 yields a RichTextBox named
    ''' "richtext_5". Unknown types return Nothing.
    ''' </summary>
    Public Function createControl(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.ARControl
        Dim controlType As String = props.type.ToLower()

        ' A Static local in an instance method lives as long as this engine and never restarts.
        ' Names therefore stay unique across sections, sub-reports and repeated newReport calls.
        Static controlCounter As Integer = 0

        ' The length check keeps Substring(0, 3) from throwing on data fields shorter than three
        ' characters.
        If props.dataField.Length >= 3 Then
            If controlType = CONTROL_TYPE_FIELD And props.dataField.Substring(0, 3) = "CF_" Then
                controlType = CONTROL_TYPE_RICH_TEXT
            End If
        End If

        ' Overwrites any name loaded from the database, so the stored Name column never reaches
        ' the control.
        controlCounter += 1
        props.name = controlType & "_" & controlCounter.ToString()

        Select Case controlType

            Case CONTROL_TYPE_LABEL
                Return createLabel(props)

            Case CONTROL_TYPE_HYPERLINK
                Return createHyperlinkLabel(props)

            ' All six types share createTextBox. createTextBox and setOutputFormat then branch on
            ' props.type to set the summary behaviour and the format.
            Case CONTROL_TYPE_FIELD,
                 CONTROL_TYPE_NUMBER_FIELD,
                 CONTROL_TYPE_SUMMARY_FIELD,
                 CONTROL_TYPE_PAGE_NUMBER,
                 CONTROL_TYPE_TOTAL_PAGES,
                 CONTROL_TYPE_DATE_PRINTED
                Return createTextBox(props)

            Case CONTROL_TYPE_RICH_TEXT
                Return createRichTextBox(props)

            Case CONTROL_TYPE_LINE
                Return createLine(props)

            Case CONTROL_TYPE_SHAPE
                Return createShape(props)

            Case CONTROL_TYPE_IMAGE
                Return createImage(props)

            Case CONTROL_TYPE_BARCODE
                Return createBarcode(props)

            Case CONTROL_TYPE_SUB_REPORT
                ' createSubReport in turn calls generateSection, so building a sub-report
                ' re-enters createControl for the nested report's items.
                Return createSubReport(props)

            Case Else
                Return Nothing
        End Select

    End Function

    '============================================================================================
    ' Functions - Private
    '============================================================================================

    Private Function loadLayoutReport() As Boolean
        Dim row As DataRow

        ' Reads the single layout header row for layoutKey and entity into _layout, then chains to
        ' loadLayoutSection. A False anywhere down the chain propagates back to newReport.
        Try
            ' Clears parameters left on the shared DAL by any earlier call before adding this
            ' procedure's own.
            d.RemoveParameters
            d.AddParameter("@LayoutKey", layoutKey)
            d.AddParameter("@Entity", entity)
            row = d.ExecuteDataRow("sptLayoutReportGet")
            ' An empty result counts as failure. The message is only recorded when ro was
            ' supplied.
            If d.Populated = False Then
                If Not ro Is Nothing Then ro.appendError("Layout could not be loaded", "row")
                Return False
            End If

            With _layout
                ' Numeric columns pass 0 as the second argument to OverrideNull. Paper size and
                ' margins are read back later through the paperWidthInches and margin*Inches
                ' properties in generateReport.
                .layoutReportKey = u.OverrideNull(row.Item("LayoutReportKey"), 0)
                .layoutKey = u.OverrideNull(row.Item("LayoutKey"), 0)
                .entity = u.OverrideNull(row.Item("Entity"))
                .paperType = u.OverrideNull(row.Item("PaperType"))
                .paperWidth = u.OverrideNull(row.Item("PaperWidth"), 0)
                .paperHeight = u.OverrideNull(row.Item("PaperHeight"), 0)
                .paperOrientation = u.OverrideNull(row.Item("PaperOrientation"))
                .marginTop = u.OverrideNull(row.Item("MarginTop"), 0)
                .marginBottom = u.OverrideNull(row.Item("MarginBottom"), 0)
                .marginLeft = u.OverrideNull(row.Item("MarginLeft"), 0)
                .marginRight = u.OverrideNull(row.Item("MarginRight"), 0)
                ' Watermark is only assigned when the column is not null. loadImageFromByteArray
                ' later reads whatever _layout.watermark holds.
                If Not IsDBNull(row.Item("Watermark")) Then .watermark = row.Item("Watermark")
                .watermarkSizeMode = u.OverrideNull(row.Item("WatermarkSizeMode"))
                .watermarkAlignment = u.OverrideNull(row.Item("WatermarkAlignment"))
            End With

            ' Sections are loaded only after the header row, because their query uses the
            ' _layout.layoutReportKey set above.
            If Not loadLayoutSection() Then Return False

        Catch ex As Exception
            If Not ro Is Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Loads every section row for the layout report into LayoutSection objects in result order and
    ''' keeps them in _layout.sections. It also records the five fixed section kinds on _layout,
    ''' which generateReport matches by identity. If two rows share a fixed type, the later row wins
    ''' that slot.
    ''' </summary>
    Private Function loadLayoutSection(Optional ByVal reportTag As String = "main") As Boolean
        Dim dv As DataView
        Dim row As DataRowView
        Dim sectionArray As ArrayList
        Dim section As LayoutSection

        Try
            d.RemoveParameters
            d.AddParameter("@LayoutReportKey", _layout.layoutReportKey)
            dv = d.ExecuteDataView("sptLayoutSectionGet")
            If d.Populated = False Then
                If Not ro Is Nothing Then ro.appendError("Layout section could not be loaded", "row")
                Return False
            End If

            sectionArray = New ArrayList()
            For Each row In dv
                section = New LayoutSection()
                With section
                    .elementID = u.OverrideNull(row.Item("ElementID"), 0)
                    .parentID = u.OverrideNull(row.Item("ParentID"), 0)
                    .reportTag = u.OverrideNull(row.Item("ReportTag"))
                    .type = u.OverrideNull(row.Item("Type"))
                    .name = u.OverrideNull(row.Item("Name"))
                    ' BackColor falls back to -1. generateSection passes this on to intToColor
                    ' together with -1 as its second argument.
                    .backColor = u.OverrideNull(row.Item("BackColor"), -1)
                    .borderColor = u.OverrideNull(row.Item("BorderColor"), 0)
                    .borderStyle = u.OverrideNull(row.Item("BorderStyle"))
                    .borderLeft = u.DBBool(u.OverrideNull(row.Item("BorderLeft"), 0))
                    .borderRight = u.DBBool(u.OverrideNull(row.Item("BorderRight"), 0))
                    .borderTop = u.DBBool(u.OverrideNull(row.Item("BorderTop"), 0))
                    .borderBottom = u.DBBool(u.OverrideNull(row.Item("BorderBottom"), 0))
                    .borderThickness = u.OverrideNull(row.Item("BorderThickness"), 0)
                    .shadow = (u.OverrideNull(row.Item("Shadow"), 0) <> 0)
                    .x = u.OverrideNull(row.Item("X"), 0)
                    .y = u.OverrideNull(row.Item("Y"), 0)
                    .height = u.OverrideNull(row.Item("Height"), 0)
                    .width = u.OverrideNull(row.Item("Width"), 0)
                    .canGrow = u.DBBool(u.OverrideNull(row.Item("CanGrow"), 0))
                    .canShrink = u.DBBool(u.OverrideNull(row.Item("CanShrink"), 0))
                    .printAtBottom = u.DBBool(u.OverrideNull(row.Item("PrintAtBottom"), 0))
                    .keepTogether = u.DBBool(u.OverrideNull(row.Item("KeepTogether"), 0))
                End With

                ' Only the five fixed kinds are recorded on _layout. Group and sub-report sections
                ' are identified later by their type string.
                Select Case section.type
                    Case SECTION_REPORT_HEADER
                        _layout.reportHeaderSection = section
                    Case SECTION_REPORT_FOOTER
                        _layout.reportFooterSection = section
                    Case SECTION_PAGE_HEADER
                        _layout.pageHeaderSection = section
                    Case SECTION_PAGE_FOOTER
                        _layout.pageFooterSection = section
                    Case SECTION_DETAIL
                        _layout.detailSection = section
                End Select

                ' Every section is kept in the array, including sub-report sections, so
                ' generateReport and createSubReport both scan the same list.
                sectionArray.Add(section)
            Next

            ' Items are attached only after the array is set, because loadLayoutItems walks
            ' _layout.sections.
            _layout.sections = sectionArray.ToArray

            If Not loadLayoutItems() Then Return False
        Catch ex As Exception
            If Not ro Is Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Fetches all items of the layout report in one query. For each section it then narrows the
    ''' same DataView with a RowFilter on ParentID and attaches the matching items to that section.
    ''' Items whose ParentID matches no section are never read. A section with no items gets no
    ''' items array, which generateSection allows for.
    ''' </summary>
    Private Function loadLayoutItems() As Boolean
        Dim dv As DataView
        Dim row As DataRowView
        Dim sections As Array
        Dim section As LayoutSection
        Dim key As Int64
        Dim items As ArrayList
        Dim item As LayoutItem

        Try
            d.RemoveParameters
            d.AddParameter("@LayoutReportKey", _layout.layoutReportKey)
            dv = d.ExecuteDataView("sptLayoutItemsGet")
            If d.Populated = False Then
                If Not ro Is Nothing Then ro.appendError("Layout items could not be loaded", "row")
                Return False
            End If

            sections = _layout.sections
            For i As Integer = 0 To sections.Length - 1
                section = sections(i)
                key = section.elementID
                ' For example, a section with elementID 42 sets the filter "ParentID = 42". The
                ' filter is replaced on each pass, so each section sees only its own children.
                dv.RowFilter = "ParentID = " & key.ToString
                If dv.Count > 0 Then
                    items = New ArrayList
                    For Each row In dv
                        item = New LayoutItem()
                        With item
                            .elementID = u.OverrideNull(row.Item("ElementID"), 0)
                            .parentID = u.OverrideNull(row.Item("ParentID"), 0)
                            .reportTag = u.OverrideNull(row.Item("ReportTag"))
                            .type = u.OverrideNull(row.Item("Type"))
                            .name = u.OverrideNull(row.Item("Name"))
                            .backColor = u.OverrideNull(row.Item("BackColor"), -1)
                            .borderColor = u.OverrideNull(row.Item("BorderColor"), 0)
                            .borderStyle = u.OverrideNull(row.Item("BorderStyle"))
                            .borderLeft = u.DBBool(u.OverrideNull(row.Item("BorderLeft"), 0))
                            .borderRight = u.DBBool(u.OverrideNull(row.Item("BorderRight"), 0))
                            .borderTop = u.DBBool(u.OverrideNull(row.Item("BorderTop"), 0))
                            .borderBottom = u.DBBool(u.OverrideNull(row.Item("BorderBottom"), 0))
                            .borderThickness = u.OverrideNull(row.Item("BorderThickness"), 0)
                            .shadow = u.DBBool(u.OverrideNull(row.Item("Shadow"), 0))
                            ' Position and size go through CInt, so fractional stored values are
                            ' rounded to whole numbers.
                            .x = CInt(u.OverrideNull(row.Item("X"), 0))
                            .y = CInt(u.OverrideNull(row.Item("Y"), 0))
                            .height = CInt(u.OverrideNull(row.Item("Height"), 0))
                            .width = CInt(u.OverrideNull(row.Item("Width"), 0))

                            'label specific
                            .text = u.OverrideNull(row.Item("Text"))
                            .foreColor = u.OverrideNull(row.Item("ForeColor"), 0)
                            .fontFamily = u.OverrideNull(row.Item("FontFamily"))
                            .fontSize = u.OverrideNull(row.Item("FontSize"), 0)
                            .fontItalic = u.DBBool(u.OverrideNull(row.Item("FontItalic"), 0))
                            .fontBold = u.DBBool(u.OverrideNull(row.Item("FontBold"), 0))
                            .fontUnderline = u.DBBool(u.OverrideNull(row.Item("FontUnderline"), 0))
                            .textAlign = u.OverrideNull(row.Item("TextAlign"))

                            'line specific
                            .lineColor = u.OverrideNull(row.Item("LineColor"), 0)
                            .lineStyle = u.OverrideNull(row.Item("LineStyle"))
                            .lineWeight = u.OverrideNull(row.Item("LineWeight"), 0)
                            .x1 = u.OverrideNull(row.Item("X1"), 0)
                            .y1 = u.OverrideNull(row.Item("Y1"), 0)
                            .x2 = u.OverrideNull(row.Item("X2"), 0)
                            .y2 = u.OverrideNull(row.Item("Y2"), 0)

                            'shape specific
                            .cornerRadius = u.OverrideNull(row.Item("CornerRadius"), 0)
                            .shapeType = u.OverrideNull(row.Item("ShapeType"))

                            'image specific
                            .imageAlignment = u.OverrideNull(row.Item("ImageAlignment"))
                            .imageMode = u.OverrideNull(row.Item("ImageMode"))

                            'field specific
                            .dataField = u.OverrideNull(row.Item("DataField"))
                            ' ConfigData is parsed by ReportDesignerUtils.loadConfigData.
                            ' createSubReport later casts the result to a Hashtable to read
                            ' GroupTasks and fontFamily.
                            .configData = ReportDesignerUtils.loadConfigData(u.OverrideNull(row.Item("ConfigData")))
                            .wordWrap = u.DBBool(u.OverrideNull(row.Item("WordWrap"), 0))
                            .canGrow = u.DBBool(u.OverrideNull(row.Item("CanGrow"), 0))
                            .canShrink = u.DBBool(u.OverrideNull(row.Item("CanShrink"), 0))
                            ' DataType falls back to "text", which never matches the date check in
                            ' setOutputFormat.
                            .dataType = u.OverrideNull(row.Item("DataType"), "text")
                            ' -1 is used when the column is null. setOutputFormat then appends
                            ' no digit count.
                            .decimalPlaces = u.OverrideNull(row.Item("DecimalPlaces"), -1)
                            .showCurrencySymbol = u.DBBool(u.OverrideNull(row.Item("ShowCurrencySymbol"), 0))

                            'hyperlink specific
                            .url = u.OverrideNull(row.Item("URL"))

                            ' ImageData is only assigned when present. createImage tests its
                            ' Length to decide whether to build a picture.
                            If Not IsDBNull(row.Item("ImageData")) Then .imageData = row.Item("ImageData")

                        End With

                        items.Add(item)

                    Next
                    ' Replaces the section's items in one step with the rows gathered under the
                    ' current filter.
                    section.items = items.ToArray()
                End If
            Next

        Catch ex As Exception
            If Not ro Is Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Applies page settings from _layout to _report. It then walks _layout.sections in order,
    ''' adding a report section for each fixed or group section and filling it through
    ''' generateSection. Sections of the sub-report types are not added here; createSubReport builds
    ''' them into nested reports when a subreport item is created.
    ''' </summary>
    Private Function generateReport() As Boolean
        Dim sectionArray As Array
        Dim sectionItem As LayoutSection
        Dim secType As SectionType
        Dim sectionFound As Boolean
        Dim reportSection As GrapeCity.ActiveReports.SectionReportModel.Section

        Try

            With _report
                '------------------------------------------------------------
                ' Page settings
                '------------------------------------------------------------
                .PageSettings.PaperKind = getPaperKind(_layout.paperType)
                .PageSettings.PaperWidth = _layout.paperWidthInches
                .PageSettings.PaperHeight = _layout.paperHeightInches
                .PageSettings.Margins.Left = _layout.marginLeftInches
                .PageSettings.Margins.Right = _layout.marginRightInches
                .PageSettings.Margins.Top = _layout.marginTopInches
                .PageSettings.Margins.Bottom = _layout.marginBottomInches
                ' Printable width is paper width minus the side margins. For example, 8.5 inch
                ' paper with 0.5 inch left and right margins gives 7.5. indentControl compares
                ' positions against this value.
                .PrintWidth = .PageSettings.PaperWidth - .PageSettings.Margins.Left - .PageSettings.Margins.Right
                .PageSettings.Orientation = getOrientation(_layout.paperOrientation)
                ' A watermark image is only produced when the stored bytes are non-empty;
                ' otherwise loadImageFromByteArray returns Nothing.
                .Watermark = loadImageFromByteArray(_layout.watermark)
                .WatermarkAlignment = getImageAlignment(_layout.watermarkAlignment)
                .WatermarkSizeMode = getImageSizeMode(_layout.watermarkSizeMode)
            End With

            '------------------------------------------------------------
            ' Add sections
            '------------------------------------------------------------
            sectionArray = _layout.sections
            For i As Short = 0 To sectionArray.Length - 1 Step 1
                ' sectionFound is reset for each section, so a section that matches nothing is
                ' skipped rather than added with the previous type.
                sectionFound = False
                sectionItem = sectionArray(i)

                ' Fixed sections are matched by reference to the objects loadLayoutSection stored
                ' on _layout. Only the last row of each fixed type is therefore treated as that
                ' section.
                If sectionItem Is _layout.reportHeaderSection Then
                    secType = SectionType.ReportHeader
                    sectionFound = True
                End If

                If sectionItem Is _layout.reportFooterSection Then
                    secType = SectionType.ReportFooter
                    sectionFound = True
                End If

                If sectionItem Is _layout.pageHeaderSection Then
                    secType = SectionType.PageHeader
                    sectionFound = True
                End If

                If sectionItem Is _layout.pageFooterSection Then
                    secType = SectionType.PageFooter
                    sectionFound = True
                End If

                If sectionItem Is _layout.detailSection Then
                    secType = SectionType.Detail
                    sectionFound = True
                End If

                ' Group sections are recognised by their type string only when no fixed slot
                ' matched. Any number of them may be added.
                If Not sectionFound Then
                    If sectionItem.type = SECTION_GROUP_HEADER Then
                        secType = SectionType.GroupHeader
                        sectionFound = True
                    End If
                    If sectionItem.type = SECTION_GROUP_FOOTER Then
                        secType = SectionType.GroupFooter
                        sectionFound = True
                    End If
                End If

                If sectionFound Then
                    ' The section is added under its layout name. generateSection then sets the
                    ' same name again along with its appearance.
                    reportSection = _report.Sections.Add(secType, sectionItem.name)

                    ' Filling the typed fields here exposes the built sections through the
                    ' read-only section properties.
                    If TypeOf reportSection Is GrapeCity.ActiveReports.SectionReportModel.ReportHeader Then _reportHeaderSection = reportSection
                    If TypeOf reportSection Is GrapeCity.ActiveReports.SectionReportModel.ReportFooter Then
                        _reportFooterSection = reportSection

                        ' Only the report footer takes PrintAtBottom and KeepTogether from the
                        ' layout; other sections ignore those columns.
                        _reportFooterSection.PrintAtBottom = sectionItem.printAtBottom
                        _reportFooterSection.KeepTogether = sectionItem.keepTogether

                    End If
                    If TypeOf reportSection Is GrapeCity.ActiveReports.SectionReportModel.PageHeader Then _pageHeaderSection = reportSection
                    If TypeOf reportSection Is GrapeCity.ActiveReports.SectionReportModel.PageFooter Then _pageFooterSection = reportSection
                    If TypeOf reportSection Is GrapeCity.ActiveReports.SectionReportModel.Detail Then _detailSection = reportSection

                    ' Controls are created after the section is added to _report, so any
                    ' sub-report inside it is built while its parent section already belongs to
                    ' the report.
                    generateSection(reportSection, sectionItem)
                End If
            Next

        Catch ex As Exception
            If Not ro Is Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Applies a layout section's name, back colour, height and grow/shrink flags to a built
    ''' section and registers it in _sections. It then creates one control per layout item in stored
    ''' order. It serves both main-report sections and the sections of nested sub-reports.
    ''' </summary>
    Private Sub generateSection(reportSection As GrapeCity.ActiveReports.SectionReportModel.Section, layoutSectionItem As LayoutSection)

        Dim arr As Array
        Dim itm As LayoutItem
        Dim ctl As Object

        With reportSection
            .Name = layoutSectionItem.name
            ' The -1 second argument pairs with the -1 fallback that loadLayoutSection gives null
            ' BackColor columns.
            .BackColor = ReportDesignerUtils.intToColor(layoutSectionItem.backColor, -1)
            .Height = layoutSectionItem.heightInches
            .CanGrow = layoutSectionItem.canGrow
            .CanShrink = layoutSectionItem.canShrink
        End With

        ' Registration happens after the name is set, since _sections is keyed by section.Name.
        addSectionToHashTable(reportSection)

        arr = layoutSectionItem.items
        If Not arr Is Nothing AndAlso arr.Length > 0 Then

            For i = 0 To arr.Length - 1
                itm = arr(i)
                ' createControl may return Nothing. addControl skips such items without error, and
                ' the item is simply absent from the section.
                ctl = createControl(itm)
                addControl(reportSection, ctl, itm)

            Next

        End If

    End Sub


    ''' <summary>
    ''' Builds a static label from the item's text, font, colours, inch-based position and size, and
    ''' wrap flag. Borders are applied afterwards through setBorder.
    ''' </summary>
    Private Function createLabel(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Label
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Label()

        With ctl
            .Name = props.name
            .Text = props.text
            .ForeColor = ReportDesignerUtils.intToColor(props.foreColor)
            .Font = getFont(props.fontFamily, props.fontSize, props.fontBold, props.fontItalic, props.fontUnderline)
            .Alignment = getTextAlign(props.textAlign)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            ' IIf evaluates both branches and returns Object, which is converted back to WrapMode
            ' on assignment.
            .WrapMode = IIf(props.wordWrap, WrapMode.WordWrap, WrapMode.NoWrap)
        End With

        setBorder(ctl, props)

        createLabel = ctl

    End Function

    ''' <summary>
    ''' Builds a data-bound text box. It is also used for number, summary, page-number, total-pages
    ''' and date-printed fields.
    ''' </summary>
    Private Function createTextBox(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.TextBox

        With ctl
            .Name = props.name.Replace(" ", "_")
            .DataField = props.dataField
            .ForeColor = ReportDesignerUtils.intToColor(props.foreColor)
            .Font = getFont(props.fontFamily, props.fontSize, props.fontBold, props.fontItalic, props.fontUnderline)
            .Alignment = getTextAlign(props.textAlign)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .WrapMode = IIf(props.wordWrap, WrapMode.WordWrap, WrapMode.NoWrap)
            .CanGrow = props.canGrow
            .CanShrink = props.canShrink
            ' The format is computed before the summary settings below. For example, a numberfield
            ' with showCurrencySymbol and 2 decimal places gets "c2".
            .OutputFormat = setOutputFormat(props)

            ' Switches on props.type, not on the type chosen in createControl.
            Select Case props.type.ToLower()
                ' A summary field becomes a grand-total sum of its data field over the whole
                ' report.
                Case CONTROL_TYPE_SUMMARY_FIELD
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                ' Page number and total pages both use the PageCount summary type. They differ
                ' only in SummaryRunning: All for the running page count and None for the total.
                Case CONTROL_TYPE_PAGE_NUMBER
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                    .SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
                Case CONTROL_TYPE_TOTAL_PAGES
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                    .SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            End Select

        End With

        setBorder(ctl, props)

        createTextBox = ctl

    End Function

    ''' <summary>
    ''' Used for "CF_" data fields. Unlike createTextBox, it sets no alignment, wrap mode or output
    ''' format.
    ''' </summary>
    Private Function createRichTextBox(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.RichTextBox

        With ctl
            .Name = props.name.Replace(" ", "_")
            .DataField = props.dataField
            .ForeColor = ReportDesignerUtils.intToColor(props.foreColor)
            .Font = getFont(props.fontFamily, props.fontSize, props.fontBold, props.fontItalic, props.fontUnderline)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .CanGrow = props.canGrow
            .CanShrink = props.canShrink
        End With

        setBorder(ctl, props)

        createRichTextBox = ctl

    End Function

    ' hyperlink label is a normal label form the portal with the exception
    ' that it has a hyperlink property that dictates the url to follow
    ' when it is clicked in AR exports, not a "standard" tablejoin and datafield are not supposed to be in place in this control
    Private Function createHyperlinkLabel(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Label
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Label()

        With ctl
            .Name = props.name.Replace(" ", "_")
            .Text = props.text
            .ForeColor = ReportDesignerUtils.intToColor(props.foreColor)
            .Font = getFont(props.fontFamily, props.fontSize, props.fontBold, props.fontItalic, props.fontUnderline)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            ' The item's url becomes the label's hyperlink; the label has no DataField binding.
            .HyperLink = props.url
        End With

        setBorder(ctl, props)

        createHyperlinkLabel = ctl

    End Function

    ''' <summary>
    ''' Lines take endpoint coordinates X1, Y1, X2 and Y2 from the item instead of left, top, width
    ''' and height. They get no border from setBorder.
    ''' </summary>
    Private Function createLine(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Line
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Line()

        With ctl
            .Name = props.name
            .LineColor = ReportDesignerUtils.intToColor(props.lineColor)
            .LineStyle = getLineStyle(props.lineStyle)
            .LineWeight = props.lineWeight
            .X1 = props.x1Inches
            .Y1 = props.y1Inches
            .X2 = props.x2Inches
            .Y2 = props.y2Inches
        End With

        createLine = ctl
    End Function

    ''' <summary>
    ''' Shapes use the item's line settings for their outline and its cornerRadius as
    ''' RoundingRadius. shapeType picks a rectangle, ellipse or rounded rectangle, with rectangle
    ''' for anything else.
    ''' </summary>
    Private Function createShape(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Shape
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Shape

        With ctl
            .Name = props.name
            .LineColor = ReportDesignerUtils.intToColor(props.lineColor)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .LineStyle = getLineStyle(props.lineStyle)
            .LineWeight = props.lineWeight
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .RoundingRadius = props.cornerRadius
            .Style = getShapeStyle(props.shapeType)
        End With

        createShape = ctl

    End Function

    Private Function createImage(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Picture
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Picture()

        ' An item without image bytes yields Nothing, so addControl adds no picture for it.
        If props.imageData.Length = 0 Then
            createImage = Nothing
        Else
            With ctl
                .Image = loadImageFromByteArray(props.imageData)
                .Visible = True
                .Left = props.xInches
                .Top = props.yInches
                .Height = props.heightInches
                .Width = props.widthInches
                .SizeMode = getImageSizeMode(props.imageMode)
                .PictureAlignment = getImageAlignment(props.imageAlignment)
            End With

            createImage = ctl
        End If

    End Function

    ''' <summary>
    ''' Bound to the item's dataField. The barcode style is set by a fixed numeric cast rather than
    ''' read from the layout.
    ''' </summary>
    Private Function createBarcode(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.Barcode
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.Barcode()

        With ctl
            .DataField = props.dataField
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .Style = CType(24, GrapeCity.ActiveReports.SectionReportModel.BarCodeStyle)
        End With

        createBarcode = ctl

    End Function

    ''' <summary>
    ''' Builds a SubReport control holding a new DesignerActiveReportBase with zero margins, sized
    ''' to the item. It fills that report with every layout section whose reportTag equals the
    ''' item's, ignoring case; SubHeader, SubFooter and SubDetail become its header, footer and
    ''' detail. When the item's config sets GroupTasks, two group pairs are added with labels and
    ''' BilledTotal subtotals. The control is then registered in _subReports under the reportTag.
    ''' </summary>
    Private Function createSubReport(ByVal props As LayoutItem) As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Dim ctl As New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Dim reportTag As String = u.OverrideBlank(props.reportTag)
        ' configData is cast to a Hashtable here. False is passed as the fallback for a missing
        ' GroupTasks entry.
        Dim groupTasks = u.OverrideBlank(CType(props.configData, Hashtable)("GroupTasks"), False)

        With ctl
            .Report = New DesignerActiveReportBase
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .Name = props.name
        End With

        Dim report As DesignerActiveReportBase = ctl.Report

        ' The nested print width equals the control width, so the nested sections lay out within
        ' the space the parent gives them.
        report.PrintWidth = ctl.Width
        report.PageSettings.Margins.Bottom = 0
        report.PageSettings.Margins.Top = 0
        report.PageSettings.Margins.Left = 0
        report.PageSettings.Margins.Right = 0

        ' Add sections
        Dim sectionArray As Array = _layout.sections
        Dim sectionItem As LayoutSection
        Dim secType As SectionType
        Dim section As GrapeCity.ActiveReports.SectionReportModel.Section

        For i As Short = 0 To sectionArray.Length - 1
            sectionItem = sectionArray(i)

            ' Both tags go through OverrideBlank and ToLower before comparing, so "Tasks" and
            ' "tasks" select the same sections.
            If u.OverrideBlank(sectionItem.reportTag).ToLower() = reportTag.ToLower() Then

                Select Case sectionItem.type
                    Case SECTION_SUB_HEADER
                        secType = SectionType.ReportHeader
                    Case SECTION_SUB_FOOTER
                        secType = SectionType.ReportFooter
                    Case SECTION_SUB_DETAIL
                        secType = SectionType.Detail
                End Select

                ' Nested sections also pass through generateSection. Their names land in the
                ' engine-wide _sections table, and their controls take counter names from the same
                ' sequence.
                section = report.Sections.Add(secType, sectionItem.name)
                generateSection(section, sectionItem)

            End If
        Next

        If groupTasks Then
            Dim subtotalLabel As GrapeCity.ActiveReports.SectionReportModel.Label
            Dim subtotalTextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox

            Dim fontFamily = u.OverrideBlank(CType(props.configData, Hashtable)("fontFamily"), DEFAULT_FONT)

            Dim lp As New LayoutItem
            ' Both pairs are fetched back from Sections by name below. The names passed here must
            ' therefore match those lookups and the SummaryGroup values of the subtotal boxes.
            report.Sections.InsertGroupHF("SummaryTaskGH", "SummaryTaskGF")
            report.Sections.InsertGroupHF("TaskGH", "TaskGF")

            ' build Summary Task group
            summaryTaskHeader = report.Sections("SummaryTaskGH")
            summaryTaskFooter = report.Sections("SummaryTaskGF")

            taskHeader = report.Sections("TaskGH")
            taskFooter = report.Sections("TaskGF")

            'make label
            With lp
                .fontItalic = False
                .fontUnderline = False
                ' One LayoutItem is reused for all generated labels. Its width is set once from
                ' the nested print width scaled by 1440 and read back through widthInches for the
                ' full-width controls.
                .width = report.PrintWidth * 1440
            End With

            With summaryTaskHeader
                ' Grouping on SummaryTaskKey starts a new band when that key changes in the data.
                ' A height of 0 with CanGrow lets the band size to its label.
                .DataField = "SummaryTaskKey"
                .Height = 0
                .CanGrow = True
                .CanShrink = True

                ' make label
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtSummaryTask"
                lp.name = "txtSummaryTask"
                subtotalLabel.DataField = "SummaryTaskName"
                lp.dataField = "SummaryTaskName"
                lp.fontSize = 8
                lp.fontBold = True
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalLabel.Width = lp.widthInches
                ' Stored by indexer assignment, so an existing entry is overwritten. The same lp
                ' object is later stored for txtTask as well, so later changes to lp show through
                ' both entries.
                _controlLayoutProperties(lp.name) = lp

                .Controls.Add(subtotalLabel)

            End With

            With summaryTaskFooter
                .Height = 0
                .CanGrow = True
                .CanShrink = True

                ' make big Task Total textbox
                subtotalTextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                ' Sums BilledTotal over each SummaryTaskGH group and prints it as currency,
                ' right-aligned across the full label width.
                subtotalTextBox.DataField = "BilledTotal"
                subtotalTextBox.SummaryFunc = SummaryFunc.Sum
                subtotalTextBox.SummaryGroup = "SummaryTaskGH"
                subtotalTextBox.SummaryType = SummaryType.SubTotal
                subtotalTextBox.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalTextBox.Width = lp.widthInches
                subtotalTextBox.OutputFormat = "c"
                subtotalTextBox.Alignment = TextAlignment.Right
                .Controls.Add(subtotalTextBox)

                ' make subtotal label 1
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtSummaryTaskSubtotalB"
                lp.name = "txtSummaryTaskSubtotalB"
                subtotalLabel.DataField = "SummaryTaskName"
                lp.dataField = "SummaryTaskName"
                lp.fontSize = 8
                lp.fontBold = True
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                ' The footer labels use fixed inch positions: "Subtotal for" at 0.5 and the
                ' summary task name at 1.15. The task footer uses 2.0 and 2.65.
                subtotalLabel.Width = 3.5F
                subtotalLabel.Left = 1.15F

                .Controls.Add(subtotalLabel)

                ' make suibtotal label 2
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtSummaryTaskSubtotalA"
                subtotalLabel.Value = "Subtotal for"
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalLabel.Width = 1.0F
                subtotalLabel.Left = 0.5F
                .Controls.Add(subtotalLabel)

            End With

            'build task group
            With taskHeader
                ' Inner group on TaskKey. Its header also carries the hidden SummaryTaskKey label
                ' that taskHeader_Format reads.
                .DataField = "TaskKey"
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                ' make label
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtTask"
                lp.name = "txtTask"
                subtotalLabel.DataField = "TaskName"
                lp.dataField = "TaskName"
                lp.fontSize = 8
                ' fontBold is cleared so task rows and their footer print in regular weight,
                ' unlike the bold summary task lines.
                lp.fontBold = False
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalLabel.Width = lp.widthInches
                _controlLayoutProperties(lp.name) = lp
                .Controls.Add(subtotalLabel)

                ' hidden label for SummaryTaskKey
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtSummaryTaskKey"
                subtotalLabel.DataField = "SummaryTaskKey"
                ' Hidden, but its bound value still tells taskHeader_Format whether the task sits
                ' under a summary task.
                subtotalLabel.Visible = False
                .Controls.Add(subtotalLabel)

            End With

            With taskFooter
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                ' make big Task Total textbox
                subtotalTextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                subtotalTextBox.DataField = "BilledTotal"
                subtotalTextBox.SummaryFunc = SummaryFunc.Sum
                subtotalTextBox.SummaryGroup = "TaskGH"
                subtotalTextBox.SummaryType = SummaryType.SubTotal
                subtotalTextBox.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalTextBox.Width = lp.widthInches
                subtotalTextBox.OutputFormat = "c"
                subtotalTextBox.Alignment = TextAlignment.Right
                .Controls.Add(subtotalTextBox)

                ' make subtotal label 1
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtTaskSubtotalB"
                lp.name = "txtTaskSubtotalB"
                subtotalLabel.DataField = "TaskName"
                lp.dataField = "TaskName"
                lp.fontSize = 8
                lp.fontBold = False
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalLabel.Width = 3.5F
                subtotalLabel.Left = 2.65F
                .Controls.Add(subtotalLabel)

                ' make suibtotal label 2
                subtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
                subtotalLabel.Name = "txtTaskSubtotalA"
                subtotalLabel.Value = "Subtotal for"
                subtotalLabel.Font = getFont(fontFamily, lp.fontSize, lp.fontBold, lp.fontItalic, lp.fontUnderline)
                subtotalLabel.Width = 1.0F
                subtotalLabel.Left = 2.0F
                .Controls.Add(subtotalLabel)
            End With

        End If

        ' Registered under the reportTag. If another sub-report already used that tag, the first
        ' one stays in _subReports.
        addSubReportToHashTable(ctl, reportTag)

        createSubReport = ctl

    End Function

    ''' <summary>
    ''' Runs as each SummaryTaskGH band is formatted. A row with an empty summary task name
    ''' collapses the band entirely, leaving only the task group beneath it.
    ''' </summary>
    Private Sub summaryTaskHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles summaryTaskHeader.Format
        ' toggle visibility of Summary Task Tag based on whether or not label has any value in it
        Dim summaryTaskSection As GrapeCity.ActiveReports.SectionReportModel.Section = sender
        ' Relies on the control named txtSummaryTask that createSubReport placed in this band.
        Dim label As GrapeCity.ActiveReports.SectionReportModel.Label = _
            getControlByName("txtSummaryTask", summaryTaskSection)

        ' The test is on the label's bound Value, not on its Text.
        If u.OverrideBlank(label.Value).Length > 0 Then
            summaryTaskSection.Visible = True
        Else
            summaryTaskSection.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Runs for each TaskGH band and always calls indentControl. A task that follows an indented
    ''' one is therefore moved back to its designed position instead of keeping the previous indent.
    ''' </summary>
    Private Sub taskHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles taskHeader.Format
        ' indent the task label when the task belongs to a summary task
        Dim taskSection As GrapeCity.ActiveReports.SectionReportModel.Section = sender
        Dim label As GrapeCity.ActiveReports.SectionReportModel.Label = getControlByName("txtTask", taskSection)
        Dim hidden As GrapeCity.ActiveReports.SectionReportModel.Label = getControlByName("txtSummaryTaskKey", taskSection)
        ' lp is the shared LayoutItem stored for txtTask. An indent of 0.25 moves the label 0.25
        ' right of lp's position and narrows it by the same amount.
        Dim lp As LayoutItem = _controlLayoutProperties(label.Name)


        ' Any non-blank SummaryTaskKey counts as membership, whatever its value.
        If u.OverrideBlank(hidden.Value).Length > 0 Then
            ' this task is "in" a summary task, indent
            indentControl(label, 0.25F, lp)
        Else
            ' this task is "not in" a summary task, restore the designed position
            indentControl(label, 0.0F, lp)
        End If

    End Sub

    ''' <summary>
    ''' Searches the section's controls in order and returns the first whose name matches exactly,
    ''' after passing through OverrideBlank, or Nothing.
    ''' </summary>
    Public Function getControlByName(ByVal controlName As String, ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section) As GrapeCity.ActiveReports.SectionReportModel.ARControl

        For Each c In section.Controls

            If u.OverrideBlank(c.Name) = controlName Then Return c

        Next

        Return Nothing

    End Function

    '============================================================================================
    ' Misc functions
    '============================================================================================

    Public Function getFont(ByVal fontFamily As String, ByVal fontSize As Single, ByVal fontBold As Boolean, ByVal fontItalic As Boolean, ByVal fontUnderline As Boolean) As Drawing.Font
        ' Starts from an empty FontStyle, which is Regular, and ORs in each requested flag. For
        ' example, bold plus underline gives Bold Or Underline.
        Dim style As Drawing.FontStyle = New Drawing.FontStyle

        If fontBold Then style = style Or Drawing.FontStyle.Bold
        If fontItalic Then style = style Or Drawing.FontStyle.Italic
        If fontUnderline Then style = style Or Drawing.FontStyle.Underline

        Try

            ' Sizes are in points. If the Font constructor throws, the error is recorded and Arial
            ' at 8 points is returned, so callers always receive a font.
            Return New Drawing.Font(u.OverrideBlank(fontFamily, DEFAULT_FONT), u.OverrideBlank(fontSize, DEFAULT_FONT_SIZE, ""), style, Drawing.GraphicsUnit.Point)

        Catch ex As Exception
            If Not ro Is Nothing Then ro.appendError(ex.Message, "row")
            Return New Drawing.Font(DEFAULT_FONT, DEFAULT_FONT_SIZE)
        End Try

    End Function

    ''' <summary>
    ''' Lowercases the stored value and maps it to an alignment. Blank or unknown values give Left;
    ''' for example, "CENTER" gives Center.
    ''' </summary>
    Private Function getTextAlign(ByVal align As String) As GrapeCity.ActiveReports.Document.Section.TextAlignment
        align = u.OverrideBlank(align.ToLower(), "left")
        Select Case align
            Case "left"
                Return TextAlignment.Left
            Case "center"
                Return TextAlignment.Center
            Case "right"
                Return TextAlignment.Right
            Case Else
                Return TextAlignment.Left
        End Select
    End Function

    ''' <summary>
    ''' Blank or unrecognised names give Solid. setBorder then applies the result only to the sides
    ''' that are switched on.
    ''' </summary>
    Private Function getBorderStyle(ByVal style As String) As GrapeCity.ActiveReports.BorderLineStyle
        style = u.OverrideBlank(style.ToLower(), "solid")

        Select Case style
            Case "none"
                Return BorderLineStyle.None
            Case "solid"
                Return BorderLineStyle.Solid
            Case "dash"
                Return BorderLineStyle.Dash
            Case "dot"
                Return BorderLineStyle.Dot
            Case "dashdot"
                Return BorderLineStyle.DashDot
            Case "dashdotdot"
                Return BorderLineStyle.DashDotDot
            Case "double"
                Return BorderLineStyle.Double
            Case "thicksolid"
                Return BorderLineStyle.ThickSolid
            Case "thickdash"
                Return BorderLineStyle.ThickDash
            Case "thickdot"
                Return BorderLineStyle.ThickDot
            Case "thickdashdot"
                Return BorderLineStyle.ThickDashDot
            Case "thickdashdotdot"
                Return BorderLineStyle.ThickDashDotDot
            Case "thickdouble"
                Return BorderLineStyle.ThickDouble
            Case "extrathicksolid"
                Return BorderLineStyle.ExtraThickSolid
            Case Else
                Return BorderLineStyle.Solid
        End Select
    End Function

    ''' <summary>
    ''' Used for lines and shape outlines. Blank or unknown values give Solid.
    ''' </summary>
    Private Function getLineStyle(ByVal style As String) As GrapeCity.ActiveReports.SectionReportModel.LineStyle
        style = u.OverrideBlank(style.ToLower(), "solid")

        Select Case style
            Case "transparent"
                Return LineStyle.Transparent
            Case "solid"
                Return LineStyle.Solid
            Case "dash"
                Return LineStyle.Dash
            Case "dot"
                Return LineStyle.Dot
            Case "dashdot"
                Return LineStyle.DashDot
            Case "dashdotdot"
                Return LineStyle.DashDotDot
            Case Else
                Return LineStyle.Solid
        End Select
    End Function

    Private Function getShapeStyle(ByVal style As String) As GrapeCity.ActiveReports.SectionReportModel.ShapeType
        style = u.OverrideBlank(style.ToLower(), "rectangle")

        Select Case style
            Case "rectangle"
                Return ShapeType.Rectangle
            Case "ellipse"
                Return ShapeType.Ellipse
            Case "roundrect"
                Return ShapeType.RoundRect
            Case Else
                Return ShapeType.Rectangle
        End Select
    End Function

    ''' <summary>
    ''' Only the listed names are recognised; any other value, including blank, gives Letter.
    ''' generateReport applies the explicit paper width and height right after this.
    ''' </summary>
    Private Function getPaperKind(ByVal paperType As String) As System.Drawing.Printing.PaperKind
        paperType = u.OverrideBlank(paperType.ToLower(), "letter")

        Select Case paperType
            Case "letter"
                Return System.Drawing.Printing.PaperKind.Letter
            Case "legal"
                Return System.Drawing.Printing.PaperKind.Legal
            Case "executive"
                Return System.Drawing.Printing.PaperKind.Executive
            Case "a4"
                Return System.Drawing.Printing.PaperKind.A4
            Case "a5"
                Return System.Drawing.Printing.PaperKind.A5
            Case "b5"
                Return System.Drawing.Printing.PaperKind.B5
            Case "custom"
                Return System.Drawing.Printing.PaperKind.Custom
            Case Else
                Return System.Drawing.Printing.PaperKind.Letter
        End Select
    End Function

    ''' <summary>
    ''' Blank or unknown orientation gives Portrait, while "default" maps to the library's Default
    ''' value.
    ''' </summary>
    Private Function getOrientation(ByVal orientation As String) As GrapeCity.ActiveReports.Document.Section.PageOrientation
        orientation = u.OverrideBlank(orientation.ToLower(), "portrait")

        Select Case orientation
            Case "default"
                Return PageOrientation.Default
            Case "portrait"
                Return PageOrientation.Portrait
            Case "landscape"
                Return PageOrientation.Landscape
            Case Else
                Return PageOrientation.Portrait
        End Select
    End Function

    ''' <summary>
    ''' Shared by picture controls and the report watermark. Unknown modes give Clip.
    ''' </summary>
    Private Function getImageSizeMode(ByVal sizeMode As String) As GrapeCity.ActiveReports.SectionReportModel.SizeModes
        sizeMode = u.OverrideBlank(sizeMode.ToLower(), "clip")

        Select Case sizeMode
            Case "clip"
                Return SizeModes.Clip
            Case "stretch"
                Return SizeModes.Stretch
            Case "zoom"
                Return SizeModes.Zoom
            Case Else
                Return SizeModes.Clip
        End Select
    End Function

    ''' <summary>
    ''' Shared by pictures and the watermark. Unknown alignments give TopLeft.
    ''' </summary>
    Private Function getImageAlignment(ByVal pictureAlignment As String) As GrapeCity.ActiveReports.SectionReportModel.PictureAlignment
        pictureAlignment = u.OverrideBlank(pictureAlignment.ToLower(), "topleft")

        Select Case pictureAlignment
            Case "topleft"
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
            Case "topright"
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopRight
            Case "center"
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
            Case "bottomleft"
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.BottomLeft
            Case "bottomright"
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.BottomRight
            Case Else
                Return GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        End Select
    End Function

    ''' <summary>
    ''' Applies one colour and one line style to all four sides, using None for sides whose flag is
    ''' off. For example, style "dash" with only left and bottom on yields dashed left and bottom
    ''' edges and no top or right edge.
    ''' </summary>
    Private Sub setBorder(ByRef ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl, ByVal props As LayoutItem)
        Dim style As BorderLineStyle

        With CType(ctl, GrapeCity.ActiveReports.SectionReportModel.ARControl)
            .Border.Color = ReportDesignerUtils.intToColor(props.borderColor)
            style = getBorderStyle(props.borderStyle)
            .Border.LeftStyle = CType(IIf(props.borderLeft, style, BorderLineStyle.None), BorderLineStyle)
            .Border.RightStyle = CType(IIf(props.borderRight, style, BorderLineStyle.None), BorderLineStyle)
            .Border.TopStyle = CType(IIf(props.borderTop, style, BorderLineStyle.None), BorderLineStyle)
            .Border.BottomStyle = CType(IIf(props.borderBottom, style, BorderLineStyle.None), BorderLineStyle)
            .Border.Shadow = props.shadow
        End With

    End Sub


    ''' <summary>
    ''' Date data takes precedence over control type and yields "d". Number and summary fields yield
    ''' "c" or "n" plus the decimal count when that count is zero or more; for example, 0 places
    ''' without currency gives "n0". Date-printed fields get "dp", and every other control gets an
    ''' empty format.
    ''' </summary>
    Private Function setOutputFormat(ByVal props As LayoutItem) As String

        With props
            If .dataType.ToLower() = DATA_TYPE_DATE Then Return "d"

            If .type.ToLower() = CONTROL_TYPE_NUMBER_FIELD _
                Or .type.ToLower() = CONTROL_TYPE_SUMMARY_FIELD Then

                Dim symbol As String
                If .showCurrencySymbol = True Then
                    symbol = "c"
                Else
                    symbol = "n"
                End If

                If .decimalPlaces >= 0 Then symbol &= .decimalPlaces.ToString

                Return symbol
            End If

            If .type.ToLower() = CONTROL_TYPE_DATE_PRINTED Then Return "dp"

        End With

        Return ""
    End Function

    '============================================================================================
    ' Functions
    '============================================================================================

    Private Sub addSectionToHashTable(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section)
        ' The first section added under a name wins. A later section with the same name, such as a
        ' sub-report section reusing a main-report name, is not stored.
        Dim sectionName As String = section.Name()

        If Not _sections.Contains(sectionName) Then
            _sections.Add(sectionName, section)
        End If
    End Sub

    Private Sub addSubReportToHashTable(ByVal subReport As GrapeCity.ActiveReports.SectionReportModel.SubReport, ByVal name As String)
        ' Keyed by reportTag, so a second sub-report with the same tag is built but not
        ' registered.
        If Not _subReports.Contains(name) Then _subReports.Add(name, subReport)
    End Sub

    Private Function loadImageFromByteArray(ByVal imageData() As Byte) As Image
        ' An empty array gives Nothing instead of attempting to decode an image.
        If imageData.Length = 0 Then
            loadImageFromByteArray = Nothing
        Else
            ' The stream is not closed, because Image.FromStream needs its stream to stay open for
            ' as long as the image is used.
            Dim ms As New System.IO.MemoryStream(imageData)
            loadImageFromByteArray = Drawing.Image.FromStream(ms)
        End If
    End Function

    ''' <summary>
    ''' Moves a control right by indentWidth from its designed position in props and narrows it by
    ''' the same amount; with fromRight it only narrows the control. For example, x 1.0, width 3.0
    ''' and an indent of 0.25 give left 1.25 and width 2.75. Without props nothing changes.
    ''' </summary>
    Sub indentControl(ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl, indentWidth As Single, Optional ByVal props As LayoutItem = Nothing, Optional fromRight As Boolean = False)
        Dim left As Single
        Dim width As Single

        If indentWidth > report.PrintWidth Then
            ' don't do anything
        End If

        If Not props Is Nothing Then
            left = props.xInches + IIf(fromRight, 0, indentWidth)
            width = props.widthInches - indentWidth

            ' Checked against the main report's PrintWidth through the report property. A left
            ' edge past it falls back to the designed x.
            If left > report.PrintWidth Then
                left = props.xInches
            End If

            ' Widths under 0.05 are replaced by 0.25. For example, a control 0.2 wide indented by
            ' 0.25 would reach -0.05 and becomes 0.25.
            If width < 0.05 Then
                width = 0.25F
            End If

            With ctl
                .Left = left
                .Width = width
            End With
        End If

    End Sub

End Class
End Namespace
