Imports System.Collections.Generic
Imports System.Drawing
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Data
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section

Public MustInherit Class DesignerReportBase
    Inherits GALTEVIO.Reports.Framework.StandardReportBase


    '------------------------------------------------------------------------------------------------
    '   DesignerReportBase
    '
    '   Common components for AR2 designer generated report classes
    '
    '------------------------------------------------------------------------------------------------

    Public Enum DisplayOption As Byte
        NO_DETAIL = 1
        SUB_ITEM_DETAIL = 2
        TRANSACTIONS = 3
        HIDDEN = 4
        ' The invoice's own print options (its default when a line has none, and detail by date).
        InvoicePo = 5
        DetailByDate = 6
    End Enum

    ''' <summary>Invoice line types as stored in LineType: 1 is a header (summary) line, 2 a detail line.</summary>
    Public Enum LineType As Byte
        Header = 1
    End Enum


    '
    '   Protected variables
    '
    Protected de As Reports.Framework.ReportDesigner.DesignerEngine
    Protected addressFieldList As New ArrayList
    ''' <summary>Design-time position and size of controls that are moved while formatting.</summary>
    Private originalControlBounds As New Dictionary(Of GrapeCity.ActiveReports.SectionReportModel.ARControl, RectangleF)

    '
    '   Component collection from original AR1 report designer
    '
    Protected controlLayoutProperties As Hashtable

    '
    '   Properties passed from the report engine to use when expanding rather than
    '   paging the layout sections
    '
    Protected WithEvents reportHeaderSection As GrapeCity.ActiveReports.SectionReportModel.ReportHeader

    Protected WithEvents reportFooterSection As GrapeCity.ActiveReports.SectionReportModel.ReportFooter

    Protected WithEvents pageHeaderSection As GrapeCity.ActiveReports.SectionReportModel.PageHeader

    Protected WithEvents pageFooterSection As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    Protected WithEvents detailSection As GrapeCity.ActiveReports.SectionReportModel.Detail

    Protected Overrides Function initReport(ByVal request As ASObject, Optional ByVal aspxCaller As Boolean = False, Optional ByVal EmailV2 As Boolean = False) As Boolean
        '
        '   Create report Object
        '
        de = New Reports.Framework.ReportDesigner.DesignerEngine(d, Me)
        Return MyBase.initReport(request, aspxCaller, EmailV2)

    End Function

    Protected Sub generateReport(ByVal entity As String, Optional ByVal layoutKeyField As String = "layoutKey")
        generateReport(entity, u.OverrideBlank(parms(layoutKeyField), 0, ""))
    End Sub

    Protected Sub generateReport(ByVal entity As String, ByVal layoutKey As Long)

        '
        '   Load and expand report layouts from database
        '
        If Not de.newReport(entity, layoutKey) Then
            '
            '   If the report did not generate add an error message and exit.
            '
            Select Case LCase(entity)
                Case "estimate"
                    If Not errorsExist Then appendError("Error loading the report layout. Make sure that the estimate section of the layout has been correctly entered.", "row", "", "")
                Case "invoice"
                    If Not errorsExist Then appendError("Error loading the report layout. Make sure that the invoice section of the layout has been correctly entered.", "row", "", "")
                Case Else
                    If Not errorsExist Then appendError("Error loading the report layout", "row", "", "")
            End Select
        Else
            '
            '   Set public properties in the report engine
            '
            rpt = de.report
            If addressFieldList.Count > 0 Then rpt.addressFieldList = addressFieldList.ToArray
            rpt.subReports = subReports

            Call setFormatControlFunction(AddressOf formatControl)

            With de
                reportHeaderSection = .reportHeaderSection
                reportFooterSection = .reportFooterSection
                pageHeaderSection = .pageHeaderSection
                pageFooterSection = .pageFooterSection
                detailSection = .detailSection
                controlLayoutProperties = .controlLayoutProperties
            End With

        End If


    End Sub
    Protected Sub setFormatControlFunction(ByVal fnc As Reports.Framework.ReportDesigner.DesignerActiveReportBase.FormatControlCall)
        rpt.formatControlFunction = fnc
    End Sub
    Protected Function getSection(ByVal name As String) As GrapeCity.ActiveReports.SectionReportModel.Section
        '
        '   Find the named section in the section hashtable in designer engine
        '

        If sections.Contains(name) Then
            Return sections(name)
        Else
            Return Nothing
        End If
    End Function

    Protected Function getSectionFieldsByDataField(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal dataField As String) As Array

        '
        '   Find and return references to all report fields in a specified section by datafield name
        '
        Dim rtn As New ArrayList

        Dim ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl

        '
        '   Enumerate through controls in the section. Add all fields whose datafield matches the specified datafield to rtn
        '
        For Each ctl In section.Controls
            If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                If ctl.DataField = dataField Then
                    rtn.Add(ctl)
                End If
            End If
        Next

        '
        '   Return the array
        '
        Return rtn.ToArray()

    End Function

    Protected Function getSectionFieldsByDataField(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal dataFields() As String) As Array

        '
        '   Find and return references to all report fields in a specified section by an array of datafield names
        '
        Dim rtn As New ArrayList

        Dim ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl

        '
        '   Enumerate through controls in the section. Add all fields whose datafield matches the specified datafields to rtn
        '
        For Each ctl In section.Controls
            If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                If Array.IndexOf(dataFields, ctl.DataField) >= 0 Then
                    rtn.Add(ctl)
                End If
            End If
        Next

        '
        '   Return the array
        '
        Return rtn.ToArray()

    End Function

    Protected Function getFieldsByDataField(ByVal dataField As String) As Array

        '
        '   Find and return references to all report fields in a document by datafield name
        '
        Dim rtn As New ArrayList

        Dim sec As GrapeCity.ActiveReports.SectionReportModel.Section
        Dim arrayFields As Array

        '
        '   Enumerate through sections.
        '
        For Each s As DictionaryEntry In sections
            sec = s.Value

            arrayFields = getSectionFieldsByDataField(sec, dataField)

            '
            '   Add all fields whose datafield matches the specified datafield to rtn
            '
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In arrayFields
                rtn.Add(ctl)
            Next
        Next

        '
        '   Return the array
        '
        Return rtn.ToArray()

    End Function

    '
    '   Gets a reference to a subreport by name
    '
    Protected Function getSubReport(ByVal name As String) As GrapeCity.ActiveReports.SectionReportModel.SubReport

        '
        '   Find the named subreport in the subreport hashtable in designer engine
        '

        If subReports.Contains(name) Then
            Return subReports(name)
        Else
            Return Nothing
        End If
    End Function

    '
    '   Gets a reference to an ARControl with the specified property/value
    '
    Protected Function getFieldsByConfigData(ByVal propertyName As String, ByVal value As Object, Optional ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section = Nothing) As Array

        Dim rtn As New ArrayList
        Dim ctlLayoutProperties As Reports.Framework.ReportDesigner.LayoutItem

        '
        '   Enumerate through all controls in the detail section
        '
        If section Is Nothing Then section = getSection("Detail")

        For Each x As Object In section.Controls
            If u.OverrideBlank(x.Name) > "" Then
                ctlLayoutProperties = getControlLayoutProperties(x.Name)
                If ctlLayoutProperties.configData(propertyName) = value Then
                    rtn.Add(x)
                End If
            End If
        Next

        Return rtn.ToArray()

    End Function

    '
    '   Returns a reference to the control in the report design that matches the control name passed to it.
    '
    Protected Function getControlLayoutProperties(ByVal name As String) As Reports.Framework.ReportDesigner.LayoutItem

        '
        '   Get a reference to a record in the controlLayoutProperties hashtable that matches the name passed to it and return the reference.  If no reference has been
        '   found, return nothing.
        '
        If controlLayoutProperties Is Nothing Then Return Nothing

        If controlLayoutProperties.Contains(name) Then
            Return controlLayoutProperties(name)
        Else
            Return Nothing
        End If

    End Function

    Protected Function getControlByName(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal name As String) As GrapeCity.ActiveReports.SectionReportModel.ARControl

        '
        '   Return a reference to a control with a matching name in the specified location
        '
        For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In section.Controls
            If u.OverrideBlank(ctl.Name) = name Then Return ctl
        Next

        '
        '   If we got here then we didn't find a matching record
        '
        Return Nothing

    End Function

    ''' <summary>
    ''' The control's position and size as first seen, so a control moved while formatting one
    ''' record is placed from its design-time bounds for the next, not from where it was left.
    ''' </summary>
    Protected Function originalBounds(ByVal ctrl As GrapeCity.ActiveReports.SectionReportModel.ARControl) As RectangleF
        If Not originalControlBounds.ContainsKey(ctrl) Then
            originalControlBounds(ctrl) = New RectangleF(ctrl.Left, ctrl.Top, ctrl.Width, ctrl.Height)
        End If
        Return originalControlBounds(ctrl)
    End Function

    Protected Sub addAddressField(ByVal addressBlockDataField As String, _
                                  ByVal addr1DataField As String, _
                                  ByVal addr2DataField As String, _
                                  ByVal addr3DataField As String, _
                                  ByVal cityDataField As String, _
                                  ByVal stateDataField As String, _
                                  ByVal zipDataField As String, _
                                  Optional ByVal countryDataField As String = "")

        addressFieldList.Add(New AddressField(addressBlockDataField, addr1DataField, addr2DataField, addr3DataField, cityDataField, stateDataField, zipDataField, countryDataField))

    End Sub

    Protected Sub indentControl(ByVal ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl,
                                ByVal indentWidth As Single, _
                                Optional ByVal props As Reports.Framework.ReportDesigner.LayoutItem = Nothing, _
                                Optional ByVal fromRight As Boolean = False)

        '
        '   Indent the specified section control by the specified indent width
        '
        If props Is Nothing Then props = getControlLayoutProperties(ctl.Name)
        de.indentControl(ctl, indentWidth, props, fromRight)

    End Sub

    Protected Function getFont(ByVal fontFamily As String, ByVal fontSize As Single, ByVal fontBold As Boolean, ByVal fontItalic As Boolean, ByVal fontUnderline As Boolean) As Font

        '
        '   Takes the provided font specifications and returns a font from the font hashtable.  If one doesn't exist, it creates the font and adds it to the hashtable.
        '
        Return de.getFont(fontFamily, fontSize, fontBold, fontItalic, fontUnderline)

    End Function

    Protected Sub modifyDataFieldPrefixForSection(ByVal prefix As String, ByVal newPrefix As String, ByVal sectionName As String)

        '
        '   Changes the control prefix name for the prefix specified from prefix to newPrefix
        '
        Dim sec As GrapeCity.ActiveReports.SectionReportModel.Section = getSection(sectionName)

        If Not sec Is Nothing Then
            Dim field As GrapeCity.ActiveReports.SectionReportModel.ARControl
            Dim datafield As String

            '
            '   Enumerate through controls in the section
            '
            For Each field In sec.Controls
                If TypeOf field Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    datafield = field.DataField
                    If datafield.Length >= prefix.Length Then
                        '
                        '   If the datafield matches replace the prefix with the specified value
                        '
                        If datafield.Substring(0, prefix.Length) = prefix Then field.DataField = newPrefix & datafield.Substring(prefix.Length)
                    End If
                End If
            Next
        End If

    End Sub

    Protected Sub createCustomFieldTempTable(ByVal entity As String, ByVal associatedEntity As String, ByVal prefix As String, ByVal tempTableName As String,
                                             ByVal rootKeyField As String, ByVal rootTable As String,
                                             Optional ByVal customFieldKey As String = "0", Optional ByVal restrictClause As String = "")

        '
        '   Creates a temp table of custom field names based on entity and Context key.
        '
        Dim errorMessage As String = "CREATE TABLE " & tempTableName & " (CustomFieldKey int null"
        Dim fieldName As String
        Dim displayType As Short
        Dim row As DataRowView
        Dim dv As DataView
        Dim setFirst As Boolean

        '
        '   First get the defined fields from the fieldset
        '
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        dv = d.ExecuteDataView("spCF_InitLoadFieldSets")

        If d.Populated Then
            dv.RowFilter = "FSOwnerEntityKey = " & companyKey & " AND FSAssociatedEntity = '" & Replace(associatedEntity, "'", "''") & "'"
            For Each row In dv
                fieldName = prefix & u.OverrideNull(row("FieldName"))
                displayType = u.OverrideNull(row("DisplayType"), 0)

                Select Case displayType
                    Case 1, 2
                        '   numeric fields
                        errorMessage &= ", [" & fieldName & "] decimal(24,4) null"

                    Case 3
                        errorMessage &= ", [" & fieldName & "] datetime null"

                    Case Else
                        errorMessage &= ", [" & fieldName & "] nvarchar(max) null"

                End Select
            Next
        End If   '   create the temp table
        errorMessage &= ")"
        d.RemoveParameters(False)

        Try
            Debug.WriteLine(errorMessage)
            d.ExecNonQuery(CommandType.Text, errorMessage, True)
        Catch
            '
            '   If any error occurs during temp table creation then add a generic error message
            '
            appendError("Error creating temp tables for custom fields", "row", "", "")
        End Try

        If Not errorsExist Then
            '
            '   Populate the temp table from the root table.  Make sure a custom field exists for each row in the root table.
            '
            Select Case rootTable
                Case "tCompany", "tUser"
                    errorMessage = "Insert Into " & tempTableName & " (CustomFieldKey) Select " & rootKeyField & _
                        " from " & rootTable & " (nolock) Where " & rootKeyField & " > 0 and OwnerCompanyKey = " & companyKey

                Case "tStaff"
                    errorMessage = "Insert Into " & tempTableName & " (CustomFieldKey) Select " & rootKeyField & _
                        " from tUser (nolock) Where " & rootKeyField & " > 0 and CompanyKey = " & companyKey

                Case "tPurchaseOrderDetail"
                    errorMessage = "Insert Into " & tempTableName & " (CustomFieldKey) Select pod." & rootKeyField & _
                            " from tPurchaseOrderDetail pod (nolock) " &
                            "inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey " &
                            "Where pod." & rootKeyField & " > 0 and po.CompanyKey = " & companyKey
                Case "tInvoiceLine"
                    errorMessage = "INSERT INTO " & tempTableName & " (CustomFieldKey) " &
                        "SELECT DISTINCT rtn.CustomFieldKey FROM tRetainer rtn (nolock) INNER JOIN tInvoiceLine il (nolock) ON " &
                        "rtn.RetainerKey = il.RetainerKey WHERE rtn.CustomFieldKey IN (" & customFieldKey & ") AND CompanyKey = " & companyKey

                Case Else
                    errorMessage = "Insert Into " & tempTableName & " (CustomFieldKey) Select " & rootKeyField & _
                        " from " & rootTable & " (nolock) Where " & rootKeyField & _
                        IIf(customFieldKey <> "0", " IN (" & customFieldKey & ")", " > 0") & " and CompanyKey = " & companyKey
            End Select
            If restrictClause.Length > 0 Then errorMessage &= restrictClause
            d.RemoveParameters(False)
            Try
                Debug.WriteLine(errorMessage)
                d.ExecNonQuery(CommandType.Text, errorMessage, True)
            Catch
                '
                '   If any error occurs during temp table creation then add a generic error message
                '
                appendError("Error creating temp tables for custom fields", "row", "", "")
            End Try
        End If

        '
        '   populate the values for each custom field into the temp table in order to speed
        '   up report loading.
        '
        If Not errorsExist Then
            errorMessage = ""
            For Each row In dv
                fieldName = u.OverrideNull(row("FieldName"))
                displayType = u.OverrideNull(row("DisplayType"), 0)
                errorMessage &= "update " & tempTableName & " set [" & prefix & fieldName & "] = FieldValue " & _
                                  "From vCFValues Where vCFValues.FieldName = '" & Replace(fieldName, "'", "''") & "' and EntityKey = " & companyKey & _
                                  " and Entity = '" & Replace(entity, "'", "''") & "' and " & tempTableName & ".CustomFieldKey = vCFValues.CustomFieldKey AND " &
                                  "LEN(ISNULL(FieldValue, '')) > 0;"
            Next
            Try
                Debug.WriteLine(errorMessage)
                Dim startSql As DateTime = DateTime.Now
                Dim sqlDuration As Double

                If errorMessage.Length > 0 Then

                    d.ExecNonQuery(CommandType.Text, errorMessage, True)
                    sqlDuration = DateDiff(DateInterval.Second, startSql, Date.Now)
                    Debug.WriteLine(sqlDuration)
                End If

                dv.RowFilter &= "AND DisplayType > 3"

                dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM " & tempTableName)
                For Each r As DataRow In dt.Rows
                    errorMessage = "UPDATE " & tempTableName & " SET "
                    For i As Integer = 0 To dv.Count - 1
                        row = dv(i)
                        fieldName = prefix & row("FieldName")
                        If IsDBNull(r.Item(fieldName)) Then Continue For
                        If setFirst Then errorMessage &= ", "
                        errorMessage &= "[" & fieldName & "] = '" &
                            Replace(u.StripHTML(u.OverrideBlank(r.Item(fieldName)), True, True), "'", "''") & "'"
                        setFirst = True
                    Next
                    errorMessage &= " WHERE CustomFieldKey = " & r.Item("CustomFieldKey")
                    If setFirst Then d.ExecNonQuery(CommandType.Text, errorMessage, True)
                    setFirst = False
                Next

            Catch
                appendError("Error populating temp tables for custom fields", "row", "", "")
            End Try

        End If

    End Sub

    Protected Sub resetControlProperties(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section)

        '
        '   Reset all section controls to their original location
        '
        For Each x As Object In section.Controls
            Dim prop As Reports.Framework.ReportDesigner.LayoutItem = getControlLayoutProperties(x.Name)

            If TypeOf x Is GrapeCity.ActiveReports.SectionReportModel.Line Then
                x.Y1 = prop.y1Inches
                x.Y2 = prop.y2Inches
            Else
                x.Top = prop.yInches
            End If
            x.Visible = True

        Next

    End Sub

    Protected Sub InsertSubreportGroup(ByVal subReport As GrapeCity.ActiveReports.SectionReportModel.SubReport, ByVal groupField As String, ByVal nameSuffix As String,
                                       ByRef groupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader, ByRef groupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter,
                                       Optional ByVal font As Font = Nothing)
        Dim gh1 As New GrapeCity.ActiveReports.SectionReportModel.TextBox


        '
        '   Insert groups for subdetails
        '
        subReport.Report.Sections.InsertGroupHF("GroupHeader" & nameSuffix, "GroupFooter" & nameSuffix)
        groupHeader = subReport.Report.Sections("GroupHeader" & nameSuffix)
        groupFooter = subReport.Report.Sections("GroupFooter" & nameSuffix)

        '
        '   Set up the Site field in the Header 1 section
        '
        gh1.DataField = groupField
        gh1.Name = "txtGroupHeader" & nameSuffix

        groupHeader.DataField = groupField
        groupHeader.CanGrow = True
        groupHeader.CanShrink = True
        groupHeader.Controls.Add(gh1)

        groupFooter.CanGrow = True
        groupFooter.CanShrink = True
        groupFooter.Height = 0

    End Sub


    Protected Sub formatSubreportGroups(ByVal subReport As GrapeCity.ActiveReports.SectionReportModel.SubReport,
                                        ByVal groupField As String, ByVal level As Integer, ByVal controlName As String,
                                        ByVal controlWidth As Single,
                                        ByVal showSubtotal As Boolean, ByVal hideDetail As Boolean,
                                        ByRef indentWidth As Single, ByVal indentLevel As Integer, Optional ByVal font As Font = Nothing)


        Dim gh As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = subReport.Report.Sections("GroupHeader" & level.ToString)
        Dim d As GrapeCity.ActiveReports.SectionReportModel.Detail = subReport.Report.Sections(IIf(subReport.Tag = "BO", "BroadcastOrders", "InsertionOrders") & "SubDetail")
        Dim gf As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = subReport.Report.Sections("GroupFooter" & level.ToString)
        Dim gh1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = getControlByName(gh, controlName)
        Dim rw As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim subTotals As Array = getFieldsByConfigData("ShowSubtotal", True, d)
        Dim subDates As Array = getFieldsByConfigData("DateSummaryFunction", "Max", d)
        Dim subDatesMin As Array = getFieldsByConfigData("DateSummaryFunction", "Min", d)
        Dim maxTextboxHeight As Single = 0
        Dim ctlProperties As Reports.Framework.ReportDesigner.LayoutItem = getControlLayoutProperties(subReport.Name)
        Dim overallSubreportName As String = subReport.Tag
        Dim subtotalDisplayText As String = u.OverrideBlank(ctlProperties.configData(overallSubreportName & "GroupSubtotalDisplay" & level.ToString), "Same as subject")
        Dim minRightBound As Single = 9999

        '
        '   Create the textbox for the group header if it was not found in the section
        '
        If gh1 Is Nothing Then
            gh1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            gh1.Name = controlName
            gh1.DataField = groupField
            gh.Controls.Add(gh1)
        End If

        '
        '   Adjust the layout of the group header to accomodate the subtotals
        '
        gh1.Left = indentWidth
        gh1.Width = controlWidth - indentWidth

        If Not font Is Nothing Then
            gh1.Font = font
        Else
            gh1.Font = getFont(gh1.Font.FontFamily.Name, gh1.Font.Size, True, gh1.Font.Italic, gh1.Font.Underline)
        End If

        gh1.CanGrow = True
        gh1.CanShrink = True

        If showSubtotal Then
            '
            '   Add the subtotal controls
            '
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox In subTotals
                '
                ' Create the footer textbox for this item
                '
                rw = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                With rw
                    .Name = ctl.Name & "_subtotal_" & indentLevel.ToString
                    .Alignment = ctl.Alignment
                    .BackColor = ctl.BackColor
                    If Not hideDetail Then .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Bounds = ctl.Bounds
                    .CanGrow = True
                    .CanShrink = True
                    .DataField = ctl.DataField
                    If Not font Is Nothing Then
                        .Font = font
                    Else
                        .Font = getFont(ctl.Font.FontFamily.Name, ctl.Font.Size, True, ctl.Font.Italic, ctl.Font.Underline)
                    End If

                    .ForeColor = ctl.ForeColor
                    .Height = ctl.Height
                    .Left = ctl.Left

                    .OutputFormat = ctl.OutputFormat
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                    .SummaryGroup = gh.Name
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Padding = ctl.Padding
                    .Tag = "subtotal"

                    If ctl.Top + ctl.Height > maxTextboxHeight Then maxTextboxHeight = ctl.Top + ctl.Height
                    If .Left < minRightBound Then minRightBound = .Left
                End With

                If hideDetail Then
                    gh.Controls.Add(rw)
                    '
                    '   Don't let the group header field overlap the subtotal column
                    '
                    If gh1.Left + gh1.Width > rw.Left Then gh1.Width = gh1.Width - (gh1.Left + gh1.Width - rw.Left)

                Else
                    gf.Controls.Add(rw)

                End If
            Next

            '
            '   Add the latest date controls
            '
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox In subDates
                '
                ' Create the footer textbox for this item
                '
                rw = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                With rw
                    .Name = ctl.Name & "_subtotal_" & indentLevel.ToString
                    .Alignment = ctl.Alignment
                    .BackColor = ctl.BackColor
                    If Not hideDetail Then .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Bounds = ctl.Bounds
                    .CanGrow = True
                    .CanShrink = True
                    .DataField = ctl.DataField
                    If Not font Is Nothing Then
                        .Font = font
                    Else
                        .Font = getFont(ctl.Font.FontFamily.Name, ctl.Font.Size, True, ctl.Font.Italic, ctl.Font.Underline)
                    End If
                    .ForeColor = ctl.ForeColor
                    .Height = ctl.Height
                    .Left = ctl.Left
                    .OutputFormat = ctl.OutputFormat
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Max
                    .SummaryGroup = gh.Name
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Padding = ctl.Padding
                    .Tag = "subtotal"
                    If ctl.Top + ctl.Height > maxTextboxHeight Then maxTextboxHeight = ctl.Top + ctl.Height
                    If .Left < minRightBound Then minRightBound = .Left

                End With

                '
                '   Add the control to the appropriate section
                '
                If hideDetail Then
                    gh.Controls.Add(rw)
                    '
                    '   Don't let the group header field overlap the subtotal column
                    '
                    If gh1.Left + gh1.Width > rw.Left Then gh1.Width = gh1.Width - (gh1.Left + gh1.Width - rw.Left)

                Else
                    gf.Controls.Add(rw)
                End If
            Next

            '
            '   Add the earliest date controls
            '
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox In subDatesMin
                '
                ' Create the footer textbox for this item
                '
                rw = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                With rw
                    .Name = ctl.Name & "_subtotal_" & indentLevel.ToString
                    .Alignment = ctl.Alignment
                    .BackColor = ctl.BackColor
                    If Not hideDetail Then .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Bounds = ctl.Bounds
                    .CanGrow = True
                    .CanShrink = True
                    .DataField = ctl.DataField
                    If Not font Is Nothing Then
                        .Font = font
                    Else
                        .Font = getFont(ctl.Font.FontFamily.Name, ctl.Font.Size, True, ctl.Font.Italic, ctl.Font.Underline)
                    End If
                    .ForeColor = ctl.ForeColor
                    .Height = ctl.Height
                    .Left = ctl.Left
                    .OutputFormat = ctl.OutputFormat
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Min
                    .SummaryGroup = gh.Name
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Padding = ctl.Padding
                    .Tag = "subtotal"
                    If ctl.Top + ctl.Height > maxTextboxHeight Then maxTextboxHeight = ctl.Top + ctl.Height
                    If .Left < minRightBound Then minRightBound = .Left

                End With

                '
                '   Add the control to the appropriate section
                '
                If hideDetail Then
                    gh.Controls.Add(rw)
                    '
                    '   Don't let the group header field overlap the subtotal column
                    '
                    If gh1.Left + gh1.Width > rw.Left Then gh1.Width = gh1.Width - (gh1.Left + gh1.Width - rw.Left)

                Else
                    gf.Controls.Add(rw)
                End If
            Next

            Dim sgl As New GrapeCity.ActiveReports.SectionReportModel.Label
            '
            '   Add the Subtotal text label
            '
            With sgl


                .Name = "SubtotalLabel_" & indentLevel.ToString
                .Width = minRightBound - 0.1
                .WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                .DataField = groupField
                .Font = gh1.Font
                .Tag = subtotalDisplayText
                .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            End With

            gf.Controls.Add(sgl)
        End If

        '
        '   Adjust the layout
        '
        gf.Height = maxTextboxHeight

        If hideDetail Then
            d.Height = 0
            d.Visible = False
        End If

    End Sub

    Protected Sub HideControl(ByVal controlToHide As GrapeCity.ActiveReports.SectionReportModel.ARControl)

        '
        '   The controlToHide is removed from it's current location in the section.
        '   a check is performed to see if any control shares the vertical space with this control.  If this is so, the
        '   position of the overlapping fields will be checked to determine whether to collapse the space horizontally or vertically.
        '   If theOccupiedRightOrBottom control is completely to the right or below the controlToHide, these controles are moved up and the space removed
        '   horizontally by the width of the controlToHide.  if, however, the occupiedRightOrBottom control occupies the same vertical space the the control to
        '   the right or below the control, the occupiedRightOrBottom but occupies the same vertical space, the occupiedRightOrBottom control and all controls below it
        '   will be moved up and the entire space will be collapsed vertically.  Otherwise, all controls overlapping the control to hide horizontally will be moved up
        '   to fill the hidden space
        '
        Dim sectionToEvaluate As GrapeCity.ActiveReports.SectionReportModel.Section = controlToHide.Parent

        Dim controlsToMoveUp As New ArrayList
        Dim controlsToMoveLeft As New ArrayList
        Dim controlsToMoveUpRight As New ArrayList

        Dim controlsToMoveHorizontally As Boolean = True
        Dim controlsHorizontallyMatch As Boolean = True
        Dim controlsToMoveVertically As Boolean = True

        Dim heightFromHiddenControl As Single = controlToHide.Height
        Dim maxTop1 As Single = 0
        Dim maxTop2 As Single = 0

        '
        '   Find controls to adjust in the place specified by controlToHide
        '
        For Each field As GrapeCity.ActiveReports.SectionReportModel.ARControl In sectionToEvaluate.Controls

            If field.Name <> controlToHide.Name And field.Visible Then
                If ControlsOverlapHorizontally(field, controlToHide) Then
                    '
                    '   If a control occupies the same rows with a field in the area where the control to be hidden was then don't
                    '   remove the hidden control's position horizontally
                    '
                    If field.Left < controlToHide.Left Then
                        controlsToMoveHorizontally = False
                    ElseIf field.Left + field.Width > controlToHide.Left + controlToHide.Width Then
                        controlsHorizontallyMatch = False
                    Else
                        controlsToMoveVertically = False
                    End If

                ElseIf ControlsOverlapVertically(field, controlToHide) And field.Top > controlToHide.Top Then
                    '
                    '   Here we get a list of all controls to the right of the controlToHide.   In reality, it is assumed that if there are any other
                    '   controls to the right of this control that the display will be left to right so only one control will match this criteria.  Otherwise,
                    '   all controls that match this criteria will be considered
                    '
                    controlsToMoveUpRight.Add(field)

                    If field.Top - heightFromHiddenControl < controlToHide.Top + controlToHide.Height Then
                        If field.Left + field.Width > controlToHide.Left And field.Left <= controlToHide.Left And (maxTop1 > field.Top Or maxTop1 = 0) Then maxTop1 = field.Top
                        If field.Left < controlToHide.Left + controlToHide.Width And field.Left + field.Width > controlToHide.Left + controlToHide.Width And (maxTop2 > field.Top Or maxTop2 = 0) Then maxTop2 = field.Top
                    End If

                ElseIf field.Top > controlToHide.Top Then
                    '
                    '   Here we get a list of all controls to the immediately below of the controlToHide
                    '
                    If field.Left < controlToHide.Left Then
                        controlsToMoveUp.Add(field)
                    Else
                        controlsToMoveLeft.Add(field)
                    End If
                End If
            End If
        Next

        If Not controlsToMoveHorizontally And controlsToMoveUp.Count > 0 And maxTop1 > 0 Or Not controlsHorizontallyMatch And controlsToMoveLeft.Count > 0 _
                    And maxTop2 > 0 Then controlsToMoveVertically = False
        '
        '   Get the largest height adjustment necessary
        '
        If maxTop1 > 0 And maxTop2 > 0 Then
            If maxTop1 > maxTop2 Then
                maxTop1 = maxTop2
            Else
                maxTop2 = maxTop1
            End If
        End If

        If controlsToMoveHorizontally And controlsToMoveUp.Count = 0 Then maxTop1 = 0
        maxTop1 = Math.Abs(maxTop1 - controlToHide.Height)
        If controlsHorizontallyMatch And controlsToMoveLeft.Count = 0 Then maxTop2 = 0
        maxTop2 = Math.Abs(maxTop2 - controlToHide.Height)

        '
        '   If controlsToMoveHorizontally is true then move all the controls up to close the vertical space taken by controlToHide
        '
        If controlsToMoveHorizontally Then
            For Each field As Object In controlsToMoveUp
                If TypeOf field Is GrapeCity.ActiveReports.SectionReportModel.Line Then
                    field.Y1 = field.Y1 - maxTop1
                    field.Y2 = field.Y2 - maxTop1
                Else
                    field.Top = field.Top - maxTop1
                End If
            Next
        End If
        '
        '   If controlsToMoveLeft is true then move all the controls up to close the vertical space taken by controlToHide
        '
        If controlsHorizontallyMatch Then
            For Each field As Object In controlsToMoveLeft
                If TypeOf field Is GrapeCity.ActiveReports.SectionReportModel.Line Then
                    field.Y1 = field.Y1 - maxTop2
                    field.Y2 = field.Y2 - maxTop2
                Else
                    field.Top = field.Top - maxTop2
                End If
            Next
        End If
        '
        '   if controlsToMoveVertically is true then move all controls to the right and below controlToHide up by the height of
        '   controlToHide.   Remember that the control to hide does not actually move, the controls on top of it do.
        '
        If controlsToMoveVertically Then
            If maxTop1 > maxTop2 Then maxTop1 = maxTop2

            For Each field As Object In controlsToMoveUpRight
                If TypeOf field Is GrapeCity.ActiveReports.SectionReportModel.Line Then
                    field.Y1 = field.Y1 - maxTop1
                    field.Y2 = field.Y2 - maxTop1
                Else
                    field.Top = field.Top - maxTop1
                End If
            Next
        End If

        controlToHide.Visible = False

    End Sub

    '   Returns true if two controls share any of the same rows between each control
    Protected Function ControlsOverlapHorizontally(ByVal Control1 As GrapeCity.ActiveReports.SectionReportModel.ARControl, _
                                                   ByVal Control2 As GrapeCity.ActiveReports.SectionReportModel.ARControl) As Boolean

        Dim C1Bottom As Single = Control1.Top + Control1.Height
        Dim C2Bottom As Single = Control2.Top + Control2.Height

        If (Control1.Top >= Control2.Top And Control1.Top <= C2Bottom) Or _
           (Control1.Top <= Control2.Top And C1Bottom >= Control2.Top) Then Return True Else Return False

    End Function

    '   Returns true if two controls share any of the same columns between each control
    Protected Function ControlsOverlapVertically(ByVal Control1 As GrapeCity.ActiveReports.SectionReportModel.ARControl, _
                                                 ByVal Control2 As GrapeCity.ActiveReports.SectionReportModel.ARControl) As Boolean

        Dim C1Right As Single = Control1.Left + Control1.Width
        Dim C2Right As Single = Control2.Left + Control2.Width

        If (Control1.Left >= Control2.Left And Control1.Left <= C2Right) Or _
           (Control1.Left <= Control2.Left And C1Right >= Control2.Left) Then Return True Else Return False

    End Function

    '------------------------  Report property declarations ---------------------


    Protected ReadOnly Property sections() As Hashtable
        Get
            '
            '   Return the sections in the designer engine
            '
            Return de.sections
        End Get
    End Property

    Protected ReadOnly Property subReports() As Hashtable
        Get
            '
            '   Returns the hashtable of subreports
            '
            Return de.subReports
        End Get
    End Property

    Protected ReadOnly Property Fields() As FieldCollection
        Get
            Return rpt.Fields
        End Get
    End Property

    Protected Overridable Sub reportHeaderSection_Format(sender As Object, e As EventArgs) Handles reportHeaderSection.Format
    End Sub

    Protected Overridable Sub reportFooterSection_Format(sender As Object, e As EventArgs) Handles reportFooterSection.Format

    End Sub

    Protected Overridable Sub pageHeaderSection_Format(sender As Object, e As EventArgs) Handles pageHeaderSection.Format

    End Sub

    Protected Overridable Sub pageFooterSection_Format(sender As Object, e As EventArgs) Handles pageFooterSection.Format

    End Sub

    Protected Overridable Sub detailSection_Format(sender As Object, e As EventArgs) Handles detailSection.Format

    End Sub

    Protected Overridable Sub formatControl(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal ctl As Object)
    End Sub


End Class
