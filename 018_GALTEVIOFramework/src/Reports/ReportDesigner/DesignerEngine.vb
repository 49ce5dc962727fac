' Builds an ActiveReports report from a layout stored in the database. newReport reads the layout
' header row, then its sections, then the items under each section, and only after all three loads
' succeed turns that in-memory layout into report sections and controls. Each load step fills the
' shared _layout object, which generateReport and the control factories then read; createSubReport
' also scans _layout.sections for sections tagged for a sub-report. Built sections, sub-reports
' and per-control layout properties are indexed by name in hashtables, and two group Format
' handlers use the stored properties at print time to hide or indent task rows. Every step returns
' False instead of throwing, so callers must check newReport's result before using report.
Imports GALTEVIO.Framework.Reports
Imports DataDynamics.ActiveReports
Imports GALTEVIO.Framework.Common
Imports System.IO
Imports System.Drawing
Imports GALTEVIO.Framework.Reports.ReportDesigner

Namespace Reports.ReportDesigner
Public Class DesignerEngine


    Private d As DAL
    Private ro As RemoteObjectHandler
    ''' <summary>
    ''' layoutKey and entity are set by newReport and are the only parameters of the first layout
    ''' query, so they must be set before loadLayoutReport runs.
    ''' </summary>
    Private layoutKey As Long
    Private entity As String = ""
    Private u As New Utilities

    ''' <summary>
    ''' Declared WithEvents so the Format handlers below fire for the group sections that
    ''' createSubReport inserts. Each createSubReport call with GroupTasks set reassigns these four
    ''' fields, so only the most recently built grouped sub-report stays wired to the handlers.
    ''' </summary>
    Private WithEvents summaryTaskHeader As GroupHeader
    Private WithEvents summaryTaskFooter As GroupFooter
    Private WithEvents taskHeader As GroupHeader
    Private WithEvents taskFooter As GroupFooter

    'Report sections
    Public Const SECTION_REPORT_HEADER As String = "ReportHeader"
    Public Const SECTION_REPORT_FOOTER As String = "ReportFooter"
    Public Const SECTION_PAGE_HEADER As String = "PageHeader"
    Public Const SECTION_PAGE_FOOTER As String = "PageFooter"
    Public Const SECTION_DETAIL As String = "Detail"
    ''' <summary>
    ''' Group header and footer sections are recognised in generateReport by this type string,
    ''' because the layout has no dedicated slot for them; the Sub types below are used only by
    ''' createSubReport.
    ''' </summary>
    Public Const SECTION_GROUP_HEADER As String = "GroupHeader"
    Public Const SECTION_GROUP_FOOTER As String = "GroupFooter"
    Public Const SECTION_SUB_HEADER As String = "SubHeader"
    Public Const SECTION_SUB_FOOTER As String = "SubFooter"
    Public Const SECTION_SUB_DETAIL As String = "SubDetail"

    'Control types
    Public Const CONTROL_TYPE_LABEL As String = "label"
    ''' <summary>
    ''' Six of these types, field through dateprinted, all become TextBox controls in createControl.
    ''' Comparisons lower-case the stored type first, so these constants must stay lower case to
    ''' match.
    ''' </summary>
    Public Const CONTROL_TYPE_FIELD As String = "field"
    Public Const CONTROL_TYPE_NUMBER_FIELD As String = "numberfield"
    Public Const CONTROL_TYPE_LINE As String = "line"
    Public Const CONTROL_TYPE_SHAPE As String = "shape"
    Public Const CONTROL_TYPE_IMAGE As String = "image"
    Public Const CONTROL_TYPE_SUB_REPORT As String = "subreport"
    Public Const CONTROL_TYPE_SUMMARY_FIELD As String = "summaryfield"
    Public Const CONTROL_TYPE_PAGE_NUMBER As String = "pagenumber"
    Public Const CONTROL_TYPE_TOTAL_PAGES As String = "totalpages"
    Public Const CONTROL_TYPE_DATE_PRINTED As String = "dateprinted"

    'Defaults
    Private Const DEFAULT_FONT As String = "Arial"
    ''' <summary>
    ''' Fallbacks used by getFont, and by the grouped-task labels in createSubReport, when the
    ''' layout gives no font family or size.
    ''' </summary>
    Private Const DEFAULT_FONT_SIZE As Short = 8
    ''' <summary>
    ''' Compared with the item's lower-cased dataType in setOutputFormat, where a date match is
    ''' checked before any number formatting.
    ''' </summary>
    Private Const DATA_TYPE_DATE As String = "date"

    'Layout PDI
    Private _report As DesignerActiveReportBase
    ''' <summary>
    ''' Rebuilt by each newReport call. indentControl reads its PrintWidth, so newReport must have
    ''' run before indentControl is used.
    ''' </summary>
    Public ReadOnly Property report As DesignerActiveReportBase
        Get
            Return _report
        End Get
    End Property
    Private _layout As LayoutReport
    Public ReadOnly Property layout As LayoutReport
        Get
            Return _layout
        End Get
    End Property

    ''' <summary>
    ''' Keyed by a sub-report item's reportTag. A second sub-report with the same tag is still built
    ''' and placed, but the first one keeps the key.
    ''' </summary>
    Private _subReports As New Hashtable
    Public ReadOnly Property subReports As Hashtable
        Get
            Return _subReports
        End Get
    End Property

    ''' <summary>
    ''' Keyed by section name and filled by generateSection for both main-report and sub-report
    ''' sections; a later section whose name is already present is not stored.
    ''' </summary>
    Private _sections As New Hashtable
    Public ReadOnly Property sections As Hashtable
        Get
            Return _sections
        End Get
    End Property

    Private _reportHeaderSection As ReportHeader
    Public ReadOnly Property reportHeaderSection As ReportHeader
        Get
            Return _reportHeaderSection
        End Get
    End Property
    Private _reportFooterSection As ReportFooter
    Public ReadOnly Property reportFooterSection As ReportFooter
        Get
            Return _reportFooterSection
        End Get
    End Property
    Private _pageHeaderSection As PageHeader
    Public ReadOnly Property pageHeaderSection As PageHeader
        Get
            Return _pageHeaderSection
        End Get
    End Property
    Private _pageFooterSection As PageFooter
    Public ReadOnly Property pageFooterSection As PageFooter
        Get
            Return _pageFooterSection
        End Get
    End Property
    Private _detailSection As Detail
    Public ReadOnly Property detailSection As Detail
        Get
            Return _detailSection
        End Get
    End Property

    ''' <summary>
    ''' Maps a control name to its LayoutItem. The Format handlers read it back to find a label's
    ''' designed position, so a control can only be indented if its name is present here.
    ''' </summary>
    Private _controlLayoutProperties As New Hashtable
    Public ReadOnly Property controlLayoutProperties As Hashtable
        Get
            Return _controlLayoutProperties
        End Get
    End Property


    ''' <summary>
    ''' Leaves ro as Nothing, so the error paths in this class record no errors.
    ''' </summary>
    Public Sub New(ByRef d As DAL)
        Me.d = d
    End Sub
    Public Sub New(ByRef d As DAL, ro As RemoteObjectHandler)
        Me.d = d
        Me.ro = ro
    End Sub

    ''' <summary>
    ''' Resets _report, _subReports, _sections, _controlLayoutProperties and _layout, so entries
    ''' from an earlier call do not stay.
    ''' </summary>
    Public Function newReport(entity As String, layoutKey As Long) As Boolean
        'Create new report object
        'Create new layout pdi
        'Create new control layout properties

        Me.entity = entity
        Me.layoutKey = layoutKey
        ' A fresh report object is created before loading, so after a failed load report points at
        ' an empty report rather than the previous one.
        _report = New DesignerActiveReportBase
        _subReports = New Hashtable
        ' The hashtables are replaced rather than cleared, so references a caller took from an
        ' earlier report keep their old contents.
        _sections = New Hashtable
        _controlLayoutProperties = New Hashtable
        _layout = New LayoutReport

        ' The loads chain: loadLayoutReport calls loadLayoutSection, which calls loadLayoutItems.
        ' A False anywhere stops the build before any section is generated.
        If Not loadLayoutReport() Then Return False

        ' generateReport runs only on a fully loaded layout. Its failure is returned as is, and
        ' the partly built report stays in report.
        Return generateReport()

    End Function
    ''' <summary>
    ''' Adds a control to a section and records its layout properties under the control's name. A
    ''' Nothing control is skipped without recording anything; createControl returns one for unknown
    ''' types and createImage for empty image data. When two controls share a name, only the first
    ''' one's properties are kept.
    ''' </summary>
    Public Sub addControl(reportSection As Section, ctl As ARControl, Optional props As LayoutItem = Nothing)
        'This sub adds a control (sub report, image, label, etc.) to a section

        If ctl Is Nothing Then Exit Sub

        'Add control to section
        reportSection.Controls.Add(ctl)

        'Add layout properties to hashtable
        If props IsNot Nothing Then
            If Not _controlLayoutProperties.Contains(ctl.Name) Then
                _controlLayoutProperties.Add(ctl.Name, props)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Dispatches on the lower-cased item type. Any type not listed, including an empty one, falls
    ''' through and returns Nothing, which addControl then ignores.
    ''' </summary>
    Public Function createControl(props As GALTEVIO.Framework.Reports.ReportDesigner.LayoutItem) As ARControl
        Dim ctl As ARControl = Nothing
        Select Case props.type.ToLower
            Case CONTROL_TYPE_LABEL
                ctl = createLabel(props)
            Case CONTROL_TYPE_FIELD, CONTROL_TYPE_NUMBER_FIELD, CONTROL_TYPE_SUMMARY_FIELD, CONTROL_TYPE_PAGE_NUMBER, CONTROL_TYPE_TOTAL_PAGES, CONTROL_TYPE_DATE_PRINTED
                ctl = createTextBox(props)
            Case CONTROL_TYPE_LINE
                ctl = createLine(props)
            Case CONTROL_TYPE_SHAPE
                ctl = createShape(props)
            Case CONTROL_TYPE_IMAGE
                ctl = createImage(props)
            Case CONTROL_TYPE_SUB_REPORT
                ctl = createSubReport(props)

        End Select

        Return ctl

    End Function

    ''' <summary>
    ''' Reads the layout header row for the current layoutKey and entity into _layout, passing each
    ''' column through OverrideNull with 0 as the fallback for numeric columns. The parameter list
    ''' is cleared first because the same object is reused by all three load queries.
    ''' </summary>
    Private Function loadLayoutReport() As Boolean
        Try

            d.RemoveParameters(False)
            d.AddParameter("@LayoutKey", layoutKey)
            d.AddParameter("@Entity", entity)
            ' Populated is checked after the call; when it is false the error is recorded and the
            ' whole load fails.
            Dim dr As DataRow = d.ExecuteDataRow("sptLayoutReportGet")
            If Not d.Populated Then
                If ro IsNot Nothing Then ro.appendError("Layout could not be loaded", "row")
                Return False
            Else
                'Assign layout dr properties to layout object
                With _layout
                    .layoutReportKey = u.OverrideNull(dr("LayoutReportKey"), 0)
                    .layoutKey = u.OverrideNull(dr("LayoutKey"), 0)
                    .entity = u.OverrideNull(dr("Entity"))
                    .paperType = u.OverrideNull(dr("PaperType"))
                    .paperWidth = u.OverrideNull(dr("PaperWidth"), 0)
                    .paperHeight = u.OverrideNull(dr("PaperHeight"), 0)
                    .paperOrientation = u.OverrideNull(dr("PaperOrientation"))
                    .marginTop = u.OverrideNull(dr("MarginTop"), 0)
                    .marginBottom = u.OverrideNull(dr("MarginBottom"), 0)
                    .marginLeft = u.OverrideNull(dr("MarginLeft"), 0)
                    .marginRight = u.OverrideNull(dr("MarginRight"), 0)
                    ' Watermark is assigned only when the column is not null; otherwise
                    ' _layout.watermark is left unassigned.
                    If Not IsDBNull(dr("Watermark")) Then .watermark = dr("Watermark")
                    .watermarkSizeMode = u.OverrideNull(dr("WatermarkSizeMode"))
                    .watermarkAlignment = u.OverrideNull(dr("WatermarkAlignment"))

                End With

                ' Sections are fetched by layoutReportKey, read just above, so this call must come
                ' after the header row is copied.
                If Not loadLayoutSection() Then Return False

            End If

        Catch ex As Exception
            If ro IsNot Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Loads every section of the layout report into _layout.sections, keeping the row order of the
    ''' query result.
    ''' </summary>
    Private Function loadLayoutSection(Optional reportTag As String = "main") As Boolean

        Try
            'Get sections for layout report
            d.RemoveParameters(False)
            d.AddParameter("@LayoutReportKey", _layout.layoutReportKey)
            ' Sections come back as a view so all rows can be walked. If Populated is false the
            ' whole load fails, so a usable layout needs its section query to succeed.
            Dim dv As DataView = d.ExecuteDataView("sptLayoutSectionGet")

            If Not d.Populated Then
                If ro IsNot Nothing Then ro.appendError("Layout section could not be loaded", "row")
                Return False
            Else

                'Assign section dv properties to layout section object
                Dim layoutSectionItem As LayoutSection
                Dim layoutSectionArray As New ArrayList
                ' Each row becomes one LayoutSection. Rows of every type go into the array,
                ' including group and sub-report sections, but only the five fixed types also get
                ' a named slot on _layout.
                For Each sectionItem As DataRowView In dv

                    layoutSectionItem = New LayoutSection
                    With layoutSectionItem
                        .elementID = u.OverrideNull(sectionItem("ElementID"), 0)
                        .parentID = u.OverrideNull(sectionItem("ParentID"), 0)
                        .reportTag = u.OverrideNull(sectionItem("ReportTag"))
                        .type = u.OverrideNull(sectionItem("Type"))
                        .name = u.OverrideNull(sectionItem("Name"))
                        .backColor = u.OverrideNull(sectionItem("BackColor"), -1)
                        .borderColor = u.OverrideNull(sectionItem("BorderColor"), 0)
                        .borderStyle = u.OverrideNull(sectionItem("BorderStyle"))
                        .borderLeft = u.DBBool(u.OverrideNull(sectionItem("BorderLeft"), 0))
                        .borderRight = u.DBBool(u.OverrideNull(sectionItem("BorderRight"), 0))
                        .borderTop = u.DBBool(u.OverrideNull(sectionItem("BorderTop"), 0))
                        .borderBottom = u.DBBool(u.OverrideNull(sectionItem("BorderBottom"), 0))
                        .borderThickness = u.OverrideNull(sectionItem("BorderThickness"), 0)
                        .shadow = u.OverrideNull(sectionItem("Shadow"), 0)
                        .x = u.OverrideNull(sectionItem("X"), 0)
                        .y = u.OverrideNull(sectionItem("Y"), 0)
                        .height = u.OverrideNull(sectionItem("Height"), 0)
                        .width = u.OverrideNull(sectionItem("Width"), 0)
                        .canGrow = u.DBBool(u.OverrideNull(sectionItem("CanGrow"), 0))
                        .canShrink = u.DBBool(u.OverrideNull(sectionItem("CanShrink"), 0))
                        .printAtBottom = u.DBBool(u.OverrideNull(sectionItem("PrintAtBottom"), 0))

                        ' If two rows share one of these types, the later row takes the slot.
                        ' generateReport then treats only that later row as the fixed section, and
                        ' the earlier one produces no section.
                        Select Case .type
                            Case SECTION_REPORT_HEADER
                                _layout.reportHeaderSection = layoutSectionItem
                            Case SECTION_REPORT_FOOTER
                                _layout.reportFooterSection = layoutSectionItem
                            Case SECTION_PAGE_HEADER
                                _layout.pageHeaderSection = layoutSectionItem
                            Case SECTION_PAGE_FOOTER
                                _layout.pageFooterSection = layoutSectionItem
                            Case SECTION_DETAIL
                                _layout.detailSection = layoutSectionItem
                        End Select
                    End With

                    layoutSectionArray.Add(layoutSectionItem)

                Next

                ' ToArray gives an Object array; later code casts each element back to
                ' LayoutSection.
                _layout.sections = layoutSectionArray.ToArray

                ' Items are matched to sections by ParentID, so sections must already be in
                ' _layout.sections when items are loaded.
                If Not loadLayoutItems() Then Return False

            End If

        Catch ex As Exception
            If ro IsNot Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Runs one query for all items of the layout, then filters the same DataView for each section.
    ''' Each section's items are the rows whose ParentID equals that section's elementID.
    ''' </summary>
    Private Function loadLayoutItems() As Boolean

        Try

            d.RemoveParameters(False)
            d.AddParameter("@LayoutReportKey", _layout.layoutReportKey)
            Dim dv As DataView = d.ExecuteDataView("sptLayoutItemsGet")
            If Not d.Populated Then
                If ro IsNot Nothing Then ro.appendError("Layout items could not be loaded", "row")
                Return False
            End If

            Dim layoutSectionItem As LayoutSection
            Dim layoutItemsArray As ArrayList
            Dim itemProps As LayoutItem
            For Each sectionObj As Object In _layout.sections
                layoutSectionItem = sectionObj
                ' Example: a section with elementID 12 sets the filter "ParentID = 12", so the
                ' view yields only that section's items; the next section replaces the filter.
                dv.RowFilter = "ParentID = " & layoutSectionItem.elementID.ToString
                ' Sections with no matching rows keep items unset, which generateSection treats
                ' the same as an empty list.
                If dv.Count > 0 Then
                    layoutItemsArray = New ArrayList
                    For Each sectionItem As DataRowView In dv
                        itemProps = New LayoutItem
                        With CType(itemProps, LayoutItem)
                            .elementID = u.OverrideNull(sectionItem("ElementID"), 0)
                            .parentID = u.OverrideNull(sectionItem("ParentID"), 0)
                            .reportTag = u.OverrideNull(sectionItem("ReportTag"))
                            .type = u.OverrideNull(sectionItem("Type"))
                            .name = u.OverrideNull(sectionItem("Name"))
                            .backColor = u.OverrideNull(sectionItem("BackColor"), -1)
                            .borderColor = u.OverrideNull(sectionItem("BorderColor"), 0)
                            .borderStyle = u.OverrideNull(sectionItem("BorderStyle"))
                            .borderLeft = u.DBBool(u.OverrideNull(sectionItem("BorderLeft"), 0))
                            .borderRight = u.DBBool(u.OverrideNull(sectionItem("BorderRight"), 0))
                            .borderTop = u.DBBool(u.OverrideNull(sectionItem("BorderTop"), 0))
                            .borderBottom = u.DBBool(u.OverrideNull(sectionItem("BorderBottom"), 0))
                            .borderThickness = u.OverrideNull(sectionItem("BorderThickness"), 0)
                            .shadow = u.DBBool(u.OverrideNull(sectionItem("Shadow"), 0))
                            .x = u.OverrideNull(sectionItem("X"), 0)
                            .y = u.OverrideNull(sectionItem("Y"), 0)
                            .height = u.OverrideNull(sectionItem("Height"), 0)
                            .width = u.OverrideNull(sectionItem("Width"), 0)
                            .text = u.OverrideNull(sectionItem("Text"))
                            .foreColor = u.OverrideNull(sectionItem("ForeColor"), 0)
                            .fontFamily = u.OverrideNull(sectionItem("FontFamily"))
                            .fontSize = u.OverrideNull(sectionItem("FontSize"), 0)
                            .fontItalic = u.DBBool(u.OverrideNull(sectionItem("FontItalic"), 0))
                            .fontBold = u.DBBool(u.OverrideNull(sectionItem("FontBold"), 0))
                            .fontUnderline = u.DBBool(u.OverrideNull(sectionItem("FontUnderline"), 0))
                            .textAlign = u.OverrideNull(sectionItem("TextAlign"))
                            .lineColor = u.OverrideNull(sectionItem("LineColor"), 0)
                            .lineStyle = u.OverrideNull(sectionItem("LineStyle"))
                            .lineWeight = u.OverrideNull(sectionItem("LineWeight"), 0)
                            .x1 = u.OverrideNull(sectionItem("X1"), 0)
                            .y1 = u.OverrideNull(sectionItem("Y1"), 0)
                            .x2 = u.OverrideNull(sectionItem("X2"), 0)
                            .y2 = u.OverrideNull(sectionItem("Y2"), 0)
                            .cornerRadius = u.OverrideNull(sectionItem("CornerRadius"), 0)
                            .shapeType = u.OverrideNull(sectionItem("ShapeType"))
                            .imageAlignment = u.OverrideNull(sectionItem("ImageAlignment"))
                            .imageMode = u.OverrideNull(sectionItem("ImageMode"))
                            .dataField = u.OverrideNull(sectionItem("DataField"))
                            ' ConfigData is parsed once here; createSubReport later looks up keys
                            ' such as GroupTasks and fontFamily in the result.
                            .configData = ReportDesignerUtils.loadConfigData(u.OverrideNull(sectionItem("ConfigData")))
                            .wordWrap = u.DBBool(u.OverrideNull(sectionItem("WordWrap"), 0))
                            .canGrow = u.DBBool(u.OverrideNull(sectionItem("CanGrow"), 0))
                            .canShrink = u.DBBool(u.OverrideNull(sectionItem("CanShrink"), 0))
                            ' A missing DataType becomes "text", which never matches the date
                            ' check in setOutputFormat.
                            .dataType = u.OverrideNull(sectionItem("DataType"), "text")
                            .decimalPlaces = u.OverrideNull(sectionItem("DecimalPlaces"), -1)
                            .showCurrencySymbol = u.DBBool(u.OverrideNull(sectionItem("ShowCurrencySymbol"), 0))
                            If Not IsDBNull(sectionItem("ImageData")) Then .imageData = sectionItem("ImageData")

                        End With

                        layoutItemsArray.Add(itemProps)

                    Next

                    layoutSectionItem.items = layoutItemsArray.ToArray

                End If

            Next

        Catch ex As Exception
            If ro IsNot Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Copies page settings from _layout onto the report, then adds one report section per
    ''' recognised layout section, in stored order, and fills it. Fixed sections are recognised by
    ''' identity with the slots set during loading, and group sections by their type string.
    ''' Sub-report sections and any other types are skipped here and built only inside
    ''' createSubReport.
    ''' </summary>
    Private Function generateReport() As Boolean

        Try

            With _report
                .PageSettings.PaperKind = getPaperKind(_layout.paperType)
                .PageSettings.PaperWidth = _layout.paperWidthInches 'With this not set, for group header/footers, the width is taken from super group headers
                .PageSettings.PaperHeight = _layout.paperHeightInches
                .PageSettings.Margins.Left = _layout.marginLeftInches
                .PageSettings.Margins.Right = _layout.marginRightInches
                .PageSettings.Margins.Top = _layout.marginTopInches
                .PageSettings.Margins.Bottom = _layout.marginBottomInches
                ' Example: paper 8.5 wide with 0.5 side margins gives PrintWidth 7.5. Sub-report
                ' task labels and indentControl depend on this value.
                .PrintWidth = .PageSettings.PaperWidth - .PageSettings.Margins.Left - .PageSettings.Margins.Right
                .PageSettings.Orientation = getOrientation(_layout.paperOrientation)
                ' loadImageFromByteArray returns Nothing for an empty array, which leaves the
                ' report without a watermark.
                .Watermark = loadImageFromByteArray(_layout.watermark)
                .WatermarkAlignment = getImageAlignment(_layout.watermarkAlignment)
                .WatermarkSizeMode = getImageSizeMode(_layout.watermarkSizeMode)

            End With

            Dim layoutSectionsArray As Array = _layout.sections
            Dim sections As SectionCollection = _report.Sections
            Dim secType As SectionType
            Dim isValidSection As Boolean
            Dim reportSection As Section

            For i As Int16 = 0 To layoutSectionsArray.Length - 1

                isValidSection = False
                Dim layoutSectionItem As LayoutSection = layoutSectionsArray(i)

                ' Identity (Is) is used rather than the type string, so only the one row held in
                ' each slot becomes that fixed section.
                If layoutSectionItem Is _layout.reportHeaderSection Then
                    secType = SectionType.ReportHeader
                    isValidSection = True
                End If
                If layoutSectionItem Is _layout.reportFooterSection Then
                    secType = SectionType.ReportFooter
                    isValidSection = True
                End If
                If layoutSectionItem Is _layout.pageHeaderSection Then
                    secType = SectionType.PageHeader
                    isValidSection = True
                End If
                If layoutSectionItem Is _layout.pageFooterSection Then
                    secType = SectionType.PageFooter
                    isValidSection = True
                End If
                If layoutSectionItem Is _layout.detailSection Then
                    secType = SectionType.Detail
                    isValidSection = True
                End If

                ' Group types are checked only when no fixed slot matched, so a fixed slot always
                ' takes precedence.
                If Not isValidSection Then
                    If layoutSectionItem.type = SECTION_GROUP_HEADER Then
                        secType = SectionType.GroupHeader
                        isValidSection = True
                    End If
                    If layoutSectionItem.type = SECTION_GROUP_FOOTER Then
                        secType = SectionType.GroupFooter
                        isValidSection = True
                    End If
                End If

                If isValidSection Then

                    ' The concrete section returned is kept in the matching typed field, so
                    ' callers can reach it through the read-only properties.
                    reportSection = sections.Add(secType, layoutSectionItem.name)
                    If TypeOf (reportSection) Is ReportHeader Then _reportHeaderSection = reportSection
                    If TypeOf (reportSection) Is ReportFooter Then
                        _reportFooterSection = reportSection
                        ' PrintAtBottom is copied only for the report footer; the loaded flag has
                        ' no effect on other section types.
                        _reportFooterSection.PrintAtBottom = layoutSectionItem.printAtBottom
                    End If
                    If TypeOf (reportSection) Is PageHeader Then _pageHeaderSection = reportSection
                    If TypeOf (reportSection) Is PageFooter Then _pageFooterSection = reportSection
                    If TypeOf (reportSection) Is Detail Then _detailSection = reportSection

                    generateSection(reportSection, layoutSectionItem)

                End If
            Next

        Catch ex As Exception
            If ro IsNot Nothing Then ro.appendError(ex.Message, "row")
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Applies size, colour and grow settings to a section, registers it by name, and creates each
    ''' of its items in stored order. It is used for both the main report and sub-reports, so
    ''' sub-report sections and controls land in the same shared hashtables.
    ''' </summary>
    Private Sub generateSection(reportSection As Section, layoutSectionItem As LayoutSection)
        'Assign properties to section
        'Call function "create control" for each item in section item

        With reportSection
            ' The name is set again after Add; addSectionToHashTable registers the section under
            ' this final name.
            .Name = layoutSectionItem.name
            .BackColor = ReportDesignerUtils.intToColor(layoutSectionItem.backColor)
            .Height = layoutSectionItem.heightInches
            .CanGrow = layoutSectionItem.canGrow
            .CanShrink = layoutSectionItem.canShrink
        End With

        addSectionToHashTable(reportSection)

        Dim items As Array = layoutSectionItem.items
        If items IsNot Nothing AndAlso items.Length > 0 Then
            For i As Int32 = 0 To items.Length - 1
                ' createControl may return Nothing. addControl skips it, so an item of unknown
                ' type leaves nothing in the section or in controlLayoutProperties.
                addControl(reportSection, createControl(items(i)), items(i))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Builds a static-text label from the item, positioned by the item's inch values. Borders are
    ''' applied through setBorder, which works on the base ARControl type.
    ''' </summary>
    Private Function createLabel(props As LayoutItem) As Label

        Dim ctl As New Label

        With CType(ctl, Label)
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
            .WordWrap = props.wordWrap
        End With

        ' setBorder takes its control ByRef as ARControl, so the label goes through a base-typed
        ' variable and is assigned back.
        Dim c As ARControl = ctl
        setBorder(c, props)

        ctl = c

        Return ctl

    End Function
    ''' <summary>
    ''' Builds a bound TextBox. Plain fields only get a data field and an output format; summary,
    ''' page number and total pages types also get summary settings, so ActiveReports computes their
    ''' values.
    ''' </summary>
    Private Function createTextBox(props As LayoutItem) As TextBox

        Dim ctl As New TextBox

        With ctl
            .Name = props.name
            .DataField = props.dataField
            .ForeColor = ReportDesignerUtils.intToColor(props.foreColor)
            .Font = getFont(props.fontFamily, props.fontSize, props.fontBold, props.fontItalic, props.fontUnderline)
            .Alignment = getTextAlign(props.textAlign)
            .BackColor = ReportDesignerUtils.intToColor(props.backColor)
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .WordWrap = props.wordWrap
            .CanGrow = props.canGrow
            .CanShrink = props.canShrink
            .OutputFormat = setOutputFormat(props)

            Select Case props.type.ToLower

                ' A summaryfield sums its data field as a grand total over the whole report.
                Case CONTROL_TYPE_SUMMARY_FIELD
                    .SummaryFunc = SummaryFunc.Sum
                    .SummaryType = SummaryType.GrandTotal

                ' pagenumber and totalpages both use PageCount. Running over all pages gives the
                ' current page number, while no running gives the page total.
                Case CONTROL_TYPE_PAGE_NUMBER
                    .SummaryFunc = SummaryFunc.Sum
                    .SummaryRunning = SummaryRunning.All
                    .SummaryType = SummaryType.PageCount

                Case CONTROL_TYPE_TOTAL_PAGES
                    .SummaryFunc = SummaryFunc.Sum
                    .SummaryRunning = SummaryRunning.None
                    .SummaryType = SummaryType.PageCount

            End Select

        End With

        Dim c As ARControl = ctl
        setBorder(c, props)
        ctl = c

        Return ctl

    End Function
    ''' <summary>
    ''' Lines are placed by their two end points rather than by left, top and size, and they get no
    ''' border.
    ''' </summary>
    Private Function createLine(props As LayoutItem) As Line

        Dim ctl As New Line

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

        Return ctl

    End Function
    ''' <summary>
    ''' Shapes take their outline from line colour, weight and style, and setBorder is not applied
    ''' to them.
    ''' </summary>
    Private Function createShape(props As LayoutItem) As Shape

        Dim ctl As New Shape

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

        Return ctl

    End Function

    ''' <summary>
    ''' Returns Nothing for empty image data, so addControl adds no picture and records no
    ''' properties for that item.
    ''' </summary>
    Private Function createImage(props As LayoutItem) As Picture

        If props.imageData.Length = 0 Then Return Nothing

        Dim ctl As New Picture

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

        Return ctl

    End Function

    ''' <summary>
    ''' Builds a sub-report control whose inner report is made from the layout sections whose
    ''' ReportTag matches this item's reportTag, ignoring case. SubHeader, SubFooter and SubDetail
    ''' become report header, report footer and detail. When configData has GroupTasks set, two
    ''' group header and footer pairs for summary tasks and tasks are added, with billed-total
    ''' subtotals. The control is registered under its reportTag.
    ''' </summary>
    Private Function createSubReport(props As LayoutItem) As SubReport
        Dim ctl As New SubReport
        Dim reportTag As String = u.OverrideBlank(props.reportTag)
        ' GroupTasks comes from the item's configData; when it is missing or blank, False is used
        ' and no task grouping is added.
        Dim boolGroupTasks As Boolean = u.OverrideBlank(props.configData("GroupTasks"), False)

        With ctl
            .Report = New DesignerActiveReportBase
            .Left = props.xInches
            .Top = props.yInches
            .Height = props.heightInches
            .Width = props.widthInches
            .Name = props.name
        End With

        'Set up new sub report layout
        Dim subRpt As DesignerActiveReportBase = ctl.Report
        ' The inner report spans exactly the control's width with zero margins, so its content
        ' lines up with the control's box on the parent page.
        subRpt.PrintWidth = ctl.Width
        subRpt.PageSettings.Margins.Bottom = 0
        subRpt.PageSettings.Margins.Top = 0
        subRpt.PageSettings.Margins.Left = 0
        subRpt.PageSettings.Margins.Right = 0

        Dim layoutSectionsArray As Array = _layout.sections
        Dim sections As SectionCollection = subRpt.Sections
        Dim secType As SectionType

        For i As Int16 = 0 To layoutSectionsArray.Length - 1

            Dim layoutSectionItem As LayoutSection = layoutSectionsArray(i)

            ' Example: an item with reportTag "Tasks" picks up sections tagged "tasks" or "TASKS";
            ' main-report sections match only if they carry the same tag.
            If u.OverrideBlank(layoutSectionItem.reportTag).ToLower = reportTag.ToLower Then

                Select Case layoutSectionItem.type
                    Case SECTION_SUB_HEADER
                        secType = SectionType.ReportHeader
                    Case SECTION_SUB_FOOTER
                        secType = SectionType.ReportFooter
                    Case SECTION_SUB_DETAIL
                        secType = SectionType.Detail

                End Select

                ' generateSection also registers these sections in the shared _sections table, so
                ' a sub-report section whose name matches an existing section is not stored there.
                Dim reportSection As Section = sections.Add(secType, layoutSectionItem.name)
                generateSection(reportSection, layoutSectionItem)
            End If

        Next

        If boolGroupTasks Then

            Dim ctl1 As Label
            Dim ctl2 As TextBox

            ' The grouped labels use the configData fontFamily, or Arial when none is set, at size
            ' 8 throughout.
            Dim fontName As String = u.OverrideBlank(props.configData("fontFamily"), DEFAULT_FONT)
            Dim ctp As New LayoutItem

            ' Two group header and footer pairs are inserted and then fetched back by name.
            ' Assigning them to the WithEvents fields hooks their Format events.
            subRpt.Sections.InsertGroupHF("SummaryTaskGH", "SummaryTaskGF")
            subRpt.Sections.InsertGroupHF("TaskGH", "TaskGF")
            summaryTaskHeader = subRpt.Sections("SummaryTaskGH")
            summaryTaskFooter = subRpt.Sections("SummaryTaskGF")
            taskHeader = subRpt.Sections("TaskGH")
            taskFooter = subRpt.Sections("TaskGF")

            ' ctp is a single LayoutItem reused for the generated controls. Its width is the
            ' sub-report's print width times 1440, and several controls below take their width
            ' from ctp.widthInches.
            With ctp
                .fontItalic = False
                .fontUnderline = False
                .width = subRpt.PrintWidth * 1440
            End With

            ' The group breaks whenever SummaryTaskKey changes. A height of 0 with CanGrow set
            ' lets the section size itself to its label.
            With summaryTaskHeader
                .DataField = "SummaryTaskKey"
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                ctl1 = New Label
                ctl1.Name = "txtSummaryTask"
                ctp.name = "txtSummaryTask"
                ctl1.DataField = "SummaryTaskName"
                ctp.dataField = "SummaryTaskName"
                ctp.fontSize = 8
                ctp.fontBold = True
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl1.Width = ctp.widthInches
                ' Stored under the label's name so taskHeader_Format and similar lookups can find
                ' layout properties for this generated label.
                _controlLayoutProperties(ctp.name) = ctp
                .Controls.Add(ctl1)
            End With

            With summaryTaskFooter
                'Summary Task GF
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                'Total Billed
                ctl2 = New TextBox
                ctl2.DataField = "BilledTotal"
                ' Sums BilledTotal within each summary-task group and prints it as currency, right
                ' aligned across the width taken from ctp; the captions added next sit at fixed
                ' left positions in the same section.
                ctl2.SummaryFunc = SummaryFunc.Sum
                ctl2.SummaryGroup = "SummaryTaskGH"
                ctl2.SummaryType = SummaryType.SubTotal
                ctl2.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl2.Width = ctp.widthInches
                ctl2.OutputFormat = "c"
                ctl2.Alignment = TextAlignment.Right
                .Controls.Add(ctl2)
                'SummaryTaskName
                ctl1 = New Label
                ctl1.Name = "txtSummaryTaskSubtotalB"
                ctp.name = "txtSummaryTaskSubtotalB"
                ctl1.DataField = "SummaryTaskName"
                ctp.dataField = "SummaryTaskName"
                ctp.fontSize = 8
                ctp.fontBold = True
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ' Fixed inch positions put the "Subtotal for" caption at 0.5 and the name at 1.15.
                ' The task footer repeats the same layout further right, at 2 and 2.65.
                ctl1.Width = 3.5
                ctl1.Left = 1.15
                .Controls.Add(ctl1)
                'Subtotal for
                ctl1 = New Label
                ctl1.Name = "txtSummaryTaskSubtotalA"
                ctl1.Value = "Subtotal for"
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl1.Width = 1
                ctl1.Left = 0.5
                .Controls.Add(ctl1)

            End With

            With taskHeader
                'Task GH
                .DataField = "TaskKey"
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                'Task name
                ctl1 = New Label
                ctl1.Name = "txtTask"
                ctp.name = "txtTask"
                ctl1.DataField = "TaskName"
                ctp.dataField = "TaskName"
                ctp.fontSize = 8
                ctp.fontBold = False
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl1.Width = ctp.widthInches
                _controlLayoutProperties(ctp.name) = ctp
                .Controls.Add(ctl1)
                'SummaryTaskKey
                ctl1 = New Label
                ctl1.Name = "txtSummaryTaskKey"
                ctl1.DataField = "SummaryTaskKey"
                ' Hidden copy of the summary task key. taskHeader_Format reads it to decide
                ' whether to indent the task name.
                ctl1.Visible = False
                .Controls.Add(ctl1)

            End With

            With taskFooter
                'Task GF
                .Height = 0
                .CanGrow = True
                .CanShrink = True
                'Total Billed
                ctl2 = New TextBox
                ctl2.DataField = "BilledTotal"
                ctl2.SummaryFunc = SummaryFunc.Sum
                ' Same billed subtotal as the summary-task footer, but reset for each task group.
                ctl2.SummaryGroup = "TaskGH"
                ctl2.SummaryType = SummaryType.SubTotal
                ctl2.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl2.Width = ctp.widthInches
                ctl2.OutputFormat = "c"
                ctl2.Alignment = TextAlignment.Right
                .Controls.Add(ctl2)
                'Task Name
                ctl1 = New Label
                ctl1.Name = "txtTaskSubtotalB"
                ctp.name = "txtTaskSubtotalB"
                ctl1.DataField = "TaskName"
                ctp.dataField = "TaskName"
                ctp.fontSize = 8
                ctp.fontBold = False
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl1.Width = 3.5
                ctl1.Left = 2.65
                .Controls.Add(ctl1)
                'Subtotal for
                ctl1 = New Label
                ctl1.Name = "txtTaskSubtotalA"
                ctl1.Value = "Subtotal for"
                ctl1.Font = getFont(fontName, ctp.fontSize, ctp.fontBold, ctp.fontItalic, ctp.fontUnderline)
                ctl1.Width = 1
                ctl1.Left = 2
                .Controls.Add(ctl1)

            End With
        End If

        ' Registered only after its sections and groups exist, under the tag that chose its
        ' sections.
        addSubReportToHashTable(ctl, reportTag)

        Return ctl

    End Function
    ''' <summary>
    ''' Hides the summary-task header when its name label is blank, so rows without a summary task
    ''' print no empty heading. getControlByName must find txtSummaryTask here, and createSubReport
    ''' adds that label to this section.
    ''' </summary>
    Private Sub summaryTaskHeader_Format(sender As Object, e As EventArgs) Handles summaryTaskHeader.Format   'Setting grouping extras
        Dim sect As Section = sender
        Dim lbl As Label = getControlByName("txtSummaryTask", sect)
        Dim val As String = u.OverrideBlank(lbl.Value)
        If val.Length > 0 Then
            sect.Visible = True
        Else
            sect.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Indents the task name when the row belongs to a summary task. The label's LayoutItem must be
    ''' in controlLayoutProperties under txtTask, where createSubReport stores it.
    ''' </summary>
    Private Sub taskHeader_Format(sender As Object, e As EventArgs) Handles taskHeader.Format
        'Indent this according to the layout
        Dim sect As Section = sender
        Dim lbl As Label = getControlByName("txtTask", sect)
        Dim lbl2 As Label = getControlByName("txtSummaryTaskKey", sect)
        Dim props As LayoutItem = controlLayoutProperties(lbl.Name)
        Dim val As String = u.OverrideBlank(lbl2.Value)
        If val.Length > 0 Then
            ' indentControl works from the stored props, not the label's current Left, so the 0.25
            ' inch indent does not add up over repeated Format calls. Rows without a summary task
            ' key go back to the designed position.
            indentControl(lbl, 0.25, props)
        Else
            indentControl(lbl, 0, props)
        End If

    End Sub

    ''' <summary>
    ''' Searches a section's controls by name, returning the first match or Nothing when none match.
    ''' Callers that use the result directly need that name to exist in the section.
    ''' </summary>
    Public Function getControlByName(controlName As String, section As Section) As ARControl

        For Each item As Object In section.Controls
            If u.OverrideBlank(item.Name) = controlName Then Return item
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Combines the three style flags into one FontStyle by OR-ing them; for example, bold plus
    ''' underline gives Bold Or Underline. If building the Font throws, the error is reported and a
    ''' plain default font is returned, so callers always get a Font.
    ''' </summary>
    Public Function getFont(fontFamily As String, fontSize As Single, fontBold As Boolean, fontItalic As Boolean, fontUnderline As Boolean) As Font

        ' A new FontStyle starts at Regular (0), so with no flags set the font is regular.
        Dim fntStyle As New FontStyle

        If fontBold Then fntStyle = fntStyle Or FontStyle.Bold
        If fontItalic Then fntStyle = fntStyle Or FontStyle.Italic
        If fontUnderline Then fntStyle = fntStyle Or FontStyle.Underline

        Try
            Dim fnt As New Font(u.OverrideBlank(fontFamily, DEFAULT_FONT),
                            u.OverrideBlank(fontSize, DEFAULT_FONT_SIZE),
                            fntStyle,
                            GraphicsUnit.Point)

            Return fnt
        Catch ex As Exception
            If ro IsNot Nothing Then ro.appendError(ex.Message, "row")
            Dim fnt As New Font(DEFAULT_FONT, DEFAULT_FONT_SIZE)
            Return fnt
        End Try


    End Function
    ''' <summary>
    ''' The get mappers below share one pattern: lower-case the stored string, put a default in
    ''' place of a blank, then match known names. Unknown names fall back to the same default that
    ''' blanks get.
    ''' </summary>
    Private Function getTextAlign(align As String) As TextAlignment
        align = u.OverrideBlank(align.ToLower, "left")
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
    ''' Maps only the line style; whether each side of a border is drawn is decided in setBorder.
    ''' </summary>
    Private Function getBorderStyle(style As String) As BorderLineStyle
        style = u.OverrideBlank(style.ToLower, "solid")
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
    ''' Shared by line controls and shape outlines.
    ''' </summary>
    Private Function getLineStyle(style As String) As LineStyle
        style = u.OverrideBlank(style.ToLower, "solid")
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

    Private Function getShapeStyle(style As String) As ShapeType
        style = u.OverrideBlank(style.ToLower, "rectangle")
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
    ''' Only these seven names are recognised; any other paper type prints as Letter.
    ''' </summary>
    Private Function getPaperKind(paperType As String) As System.Drawing.Printing.PaperKind

        paperType = u.OverrideBlank(paperType.ToLower, "letter")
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
    ''' Default is reached only when it is named explicitly; a blank or unknown orientation gives
    ''' Portrait.
    ''' </summary>
    Private Function getOrientation(orientation As String) As Document.PageOrientation

        orientation = u.OverrideBlank(orientation.ToLower, "portrait")
        Select Case orientation
            Case "default"
                Return Document.PageOrientation.Default
            Case "portrait"
                Return Document.PageOrientation.Portrait
            Case "landscape"
                Return Document.PageOrientation.Landscape
            Case Else
                Return Document.PageOrientation.Portrait
        End Select

    End Function
    ''' <summary>
    ''' Shared by the report watermark and by picture controls.
    ''' </summary>
    Private Function getImageSizeMode(sizeMode As String) As SizeModes

        sizeMode = u.OverrideBlank(sizeMode.ToLower, "clip")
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
    ''' Shared by the report watermark and by picture controls. Names are compared after
    ''' lower-casing, so "TopRight" and "topright" give the same result.
    ''' </summary>
    Private Function getImageAlignment(alignment As String) As PictureAlignment

        alignment = u.OverrideBlank(alignment.ToLower, "topleft")
        Select Case alignment
            Case "topleft"
                Return PictureAlignment.TopLeft
            Case "topright"
                Return PictureAlignment.TopRight
            Case "center"
                Return PictureAlignment.Center
            Case "bottomleft"
                Return PictureAlignment.BottomLeft
            Case "bottomright"
                Return PictureAlignment.BottomRight
            Case Else
                Return PictureAlignment.TopLeft
        End Select

    End Function

    ''' <summary>
    ''' Draws each side only when its flag is set, using one style and one colour for all drawn
    ''' sides. Example: borderTop and borderBottom true with style "dash" give dashed top and bottom
    ''' edges and no left or right edge.
    ''' </summary>
    Private Sub setBorder(ByRef ctl As ARControl, props As LayoutItem)

        'Set border
        With ctl
            .Border.Color = ReportDesignerUtils.intToColor(props.borderColor)

            Dim borderStyle As BorderLineStyle = getBorderStyle(props.borderStyle)

            ' IIf returns Object, so each result is converted back to BorderLineStyle on
            ' assignment.
            .Border.LeftStyle = IIf(props.borderLeft, borderStyle, BorderLineStyle.None)
            .Border.RightStyle = IIf(props.borderRight, borderStyle, BorderLineStyle.None)
            .Border.TopStyle = IIf(props.borderTop, borderStyle, BorderLineStyle.None)
            .Border.BottomStyle = IIf(props.borderBottom, borderStyle, BorderLineStyle.None)

            .Border.Shadow = props.shadow

        End With

    End Sub

    ''' <summary>
    ''' Picks the TextBox format string for an item. The date data type is checked first, so a
    ''' number or summary field typed as date is formatted as a date. Number and summary fields get
    ''' "c" or "n", dateprinted gets "dp", and every other case gets an empty string.
    ''' </summary>
    Private Function setOutputFormat(props As LayoutItem) As String
        With props
            If .dataType.ToLower = DATA_TYPE_DATE Then
                Return "d"
            ElseIf .type.ToLower = CONTROL_TYPE_NUMBER_FIELD Or .type.ToLower = CONTROL_TYPE_SUMMARY_FIELD Then
                Dim outputFormat As String
                If .showCurrencySymbol Then
                    outputFormat = "c"
                Else
                    outputFormat = "n"
                End If
                ' Example: currency with 2 decimal places gives "c2"; a plain number with 0 gives
                ' "n0". A null DecimalPlaces loads as -1 and adds no digit count.
                If .decimalPlaces >= 0 Then outputFormat = outputFormat & .decimalPlaces.ToString
                Return outputFormat
            ElseIf .type.ToLower = CONTROL_TYPE_DATE_PRINTED Then
                Return "dp"
            End If
        End With

        Return ""

    End Function
    ''' <summary>
    ''' Called from generateSection after the name is assigned, so the key always matches the
    ''' section's final name.
    ''' </summary>
    Private Sub addSectionToHashTable(section As Section)
        'Used to identify sections stored in RemoteBits
        Dim name As String = section.Name
        If Not _sections.Contains(name) Then
            _sections.Add(name, section)
        End If

    End Sub
    ''' <summary>
    ''' The key is the reportTag passed by createSubReport, not the control's name, so lookups must
    ''' use the tag.
    ''' </summary>
    Private Sub addSubReportToHashTable(subRpt As SubReport, name As String)
        'Used to identify sub reports stored in RemoteBits
        If Not _subReports.Contains(name) Then _subReports.Add(name, subRpt)

    End Sub

    Private Function loadImageFromByteArray(imageData As Byte()) As Image

        If imageData.Length = 0 Then Return Nothing

        ' The stream is not closed here; Image.FromStream requires its stream to stay open for the
        ' life of the returned image.
        Dim mstream As New MemoryStream(imageData)
        Dim img As Image = Image.FromStream(mstream)
        Return img

    End Function

    ''' <summary>
    ''' Shifts a control right by indentWidth and narrows it by the same amount, measured from the
    ''' designed position in props rather than from the control's current position. With fromRight
    ''' set, the left edge stays put and only the width shrinks. When props is Nothing the control
    ''' is left unchanged.
    ''' </summary>
    Public Sub indentControl(ctl As ARControl, indentWidth As Single, Optional props As LayoutItem = Nothing, Optional fromRight As Boolean = False)
        'This sub moves one control to the right and changes the width to keep the right side
        'in the same place
        'Move control right and make width narrower
        'Used for groups

        If indentWidth > report.PrintWidth Then
        End If

        If props IsNot Nothing Then

            ' Example: x 1.0, width 3.0 and indent 0.25 give left 1.25 and width 2.75; with
            ' fromRight the left stays 1.0.
            Dim newLeft As Single = props.xInches + IIf(fromRight, 0, indentWidth)
            Dim newWidth As Single = props.widthInches - indentWidth

            ' A left edge past the report's print width falls back to the designed x, and a width
            ' below 0.05 becomes 0.25, so the control never ends up with zero or negative width.
            If newLeft > report.PrintWidth Then newLeft = props.xInches
            If newWidth < 0.05 Then newWidth = 0.25

            With ctl
                .Left = newLeft
                .Width = newWidth
            End With

        End If

    End Sub


End Class
End Namespace
