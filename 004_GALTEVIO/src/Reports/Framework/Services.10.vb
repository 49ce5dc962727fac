' Builds the layout of a generated section report from XML field definitions.
' setupRptDetailSection lays out one detail text box per displayed field, placing them left to
' right. setupRptFooter and setupExcelDatePrinted add grand-total and printed-on content to the
' shared report footer. convertUTCTimes rewrites the data table in place before binding,
' converting chosen date columns to local time and trimming strings. The page-section handlers
' hide repeated headers and footers, except for export type 2. getRestrictGLCompanyWhereClause
' builds an SQL fragment limiting rows to the GL companies the current user may access. Every
' builder works on the shared rpt, rptFields, rptView, dt and exportType members.
Imports System.Web
Imports System.Xml
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Diagnostics.Eventing
Imports System.Security.Cryptography.SHA1Managed
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Xml.XPath
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Excel
Imports GrapeCity.ActiveReports.Export.Html
Imports GrapeCity.ActiveReports.Export.Word
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Constants

Namespace Reports.Framework
Partial Public Class Services
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Condition codes are numbered explicitly, and the numbers jump from 29 to 42 for the last two
    ''' members. Any stored or compared value must use these numbers as written and must not assume
    ''' a continuous range.
    ''' </summary>
    Enum CONDITION_TYPE
        EqualTo = 1
        NotEqualTo = 2
        Between = 3
        NotBetween = 4
        GreaterThan = 5
        LessThan = 6
        GreaterThanOrEqualTo = 7
        LessThanOrEqualTo = 8
        BeginsWith = 9
        DoesNotBeginWith = 10
        EndsWith = 11
        DoesNotEndWith = 12
        Contains = 13
        DoesNotContain = 14
        IsAfter = 15
        IsBefore = 16
        IsOnOrAfter = 17
        IsOnOrBefore = 18
        MonthToDate = 19
        YearToDate = 20
        Today = 21
        Yesterday = 22
        LastWeek = 23
        Blank = 24
        NotBlank = 25
        AnyOf = 26
        IsOnOrAfterToday = 27
        IsOnOrBeforeToday = 28
        IsMe = 29
        MyDepartment = 42
        MyOffice = 43
    End Enum

    ''' <summary>
    ''' Returns the total width in inches used by the detail columns. Each column advances the left
    ''' edge by its full printWidth, but the box itself is 0.01 narrower, which leaves a gap between
    ''' neighbours. For example, printWidths 1.5 and 2 give boxes at 0 (width 1.49) and 1.5 (width
    ''' 1.99), and the function returns 3.5.
    ''' </summary>
    Protected Overridable Function setupRptDetailSection() As Decimal

        Dim rptFieldColumn As Object, RDLReportFieldName As String, oColumn As GrapeCity.ActiveReports.SectionReportModel.TextBox, fieldFormat As String, xNode As XmlNode, DecimalPlaces As Integer

        'Start at left and work right as each column is added.
        Dim sngColumnLeft As Decimal = 0 ' In Inches

        'Run through Detail fields and create each in DetailSection
        Dim iFieldCn As Integer
        ' The counter is 1-based and counts displayed fields only. It makes each control name
        ' unique as DetailCtl1, DetailCtl2 and so on.
        iFieldCn = 0
        For Each rptFieldColumn In rptFields.SelectNodes("field[@display='1']")
            iFieldCn = iFieldCn + 1
            With rpt.Detail1.Controls
                RDLReportFieldName = XMLGetAttrValue(rptFieldColumn, "name")

                ' Dynamic reports keep formatString on the field node itself. Other reports look
                ' it up, along with decimalPlaces, in the rptView document.
                If isDynamicReport Then
                    fieldFormat = XMLGetAttrValue(rptFieldColumn, "formatString")
                Else
                    'removed same spaces that get removed when we generate the select statment; it has to do with the maxlen of a field whose name is removed when the spaces are remove
                    Dim newRDLRptFieldName As String = RDLReportFieldName.Replace(" ", "_").Replace("(", "_").Replace(")", "_")
                    ' The view node is named after the field with spaces and parentheses changed
                    ' to underscores, so "Due Date (UTC)" is found as Due_Date__UTC_. The data
                    ' field binding further down still uses the original name.
                    xNode = rptView.DocumentElement.SelectSingleNode(newRDLRptFieldName)
                    If IsNothing(xNode) = False Then
                        fieldFormat = XMLGetAttrValue(xNode, "formatString")
                        DecimalPlaces = OverrideBlank(XMLGetAttrValue(xNode, "decimalPlaces"), 0, "")
                    Else
                        ' With no matching view node, the column gets default formatting and zero
                        ' decimal places.
                        fieldFormat = ""
                        DecimalPlaces = 0
                    End If
                End If

                oColumn = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                oColumn.Top = 0
                oColumn.Left = sngColumnLeft

                ' printWidth must parse as a decimal, or Convert.ToDecimal throws and the whole
                ' layout stops.
                oColumn.Width = Convert.ToDecimal(XMLGetAttrValue(rptFieldColumn, "printWidth")) - 0.01
                oColumn.Tag = "detail"

                ' Only numeric-family types and "date" receive an output format. Strings and any
                ' other data types keep the text box default.
                Select Case XMLGetAttrValue(rptFieldColumn, "dataType") 'display format string based on datatype
                    Case "integer", "numeric", "money", "number"
                        Select Case exportType
                            ' Word output uses the shared NUMERIC constants. A rate with 4 decimal
                            ' places uses the 4-digit rate format, and every other decimal-places
                            ' value, including 0, falls back to the 3-digit one.
                            Case 4 ' Word
                                Select Case fieldFormat
                                    Case "integer"
                                        oColumn.OutputFormat = NUMERIC_INTEGER
                                    Case "rate"
                                        Select Case DecimalPlaces
                                            Case 0
                                                oColumn.OutputFormat = NUMERIC_RATE_3
                                            Case 3
                                                oColumn.OutputFormat = NUMERIC_RATE_3
                                            Case 4
                                                oColumn.OutputFormat = NUMERIC_RATE_4
                                            Case Else
                                                oColumn.OutputFormat = NUMERIC_RATE_3
                                        End Select

                                    Case Else
                                        oColumn.OutputFormat = NUMERIC_RATE_2
                                End Select
                            ' Excel output uses .NET numeric format strings directly: n4 for
                            ' four-place rates, n3 for all other rates, and plain n for
                            ' non-integer, non-rate values.
                            Case 2 'Excel
                                Select Case fieldFormat
                                    Case "integer"
                                        oColumn.OutputFormat = NUMERIC_INTEGER
                                    Case "rate"
                                        Select Case DecimalPlaces
                                            Case 0
                                                oColumn.OutputFormat = "n3"
                                            Case 3
                                                oColumn.OutputFormat = "n3"
                                            Case 4
                                                oColumn.OutputFormat = "n4"
                                            Case Else
                                                oColumn.OutputFormat = "n3"
                                        End Select
                                    Case Else
                                        oColumn.OutputFormat = "n"
                                End Select

                            ' Every other export type only separates integers from everything
                            ' else, so rate settings have no effect there.
                            Case Else ' PDF
                                Select Case fieldFormat
                                    Case "integer"
                                        oColumn.OutputFormat = NUMERIC_INTEGER
                                    Case Else
                                        oColumn.OutputFormat = "n"
                                End Select
                        End Select
                    Case "date"

                        ' Time and date-time formats apply to every export type. Only a plain date
                        ' switches on Excel, which gets a fixed month/day/year pattern.
                        Select Case fieldFormat
                            Case "ShortTime"
                                oColumn.OutputFormat = TIME_OUTPUT_FORMAT
                            Case "LocalTime"
                                oColumn.OutputFormat = TIME_OUTPUT_FORMAT
                            Case "ShortDateTime"
                                oColumn.OutputFormat = DATETIME_OUTPUT_FORMAT
                            Case "LocalDateTime"
                                oColumn.OutputFormat = DATETIME_OUTPUT_FORMAT
                            Case Else
                                If exportType = ReportRunManager.exportType.EXCEL Then
                                    'Format from word.vb's thisDocument_MailMerge event up front.
                                    oColumn.OutputFormat = "M/d/yyyy"
                                Else
                                    oColumn.OutputFormat = DATE_OUTPUT_FORMAT
                                End If
                        End Select

                End Select

                ' Alignment comes from the raw dataType. Because "integer" is not listed in
                ' getColumnAlignment, integer columns end up left aligned.
                oColumn.Alignment = CType(getColumnAlignment(XMLGetAttrValue(rptFieldColumn, "dataType")), GrapeCity.ActiveReports.Document.Section.TextAlignment)

                oColumn.Name = "DetailCtl" & iFieldCn.ToString

                oColumn.DataField = RDLReportFieldName

                oColumn.CanGrow = True
                oColumn.CanShrink = False

                ' Word wrap is turned on only for Excel. Every export type gets CanGrow and
                ' MultiLine, so long values can push the row taller.
                If (exportType = ReportRunManager.exportType.EXCEL) Then
                    oColumn.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                End If

                oColumn.MultiLine = True
                oColumn.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom

                rpt.Detail1.Controls.Add(oColumn)

                ' The left edge advances by width plus 0.01, which equals the field's printWidth.
                ' This keeps the columns aligned with the footer row, which advances the same way.
                sngColumnLeft = sngColumnLeft + CSng(oColumn.Width) + 0.01
            End With
        Next

        Return sngColumnLeft
    End Function
    ''' <summary>
    ''' Builds a two-row grand-total footer: a "Grand Total " caption on top and, at 0.21 inches,
    ''' one cell per displayed field. Fields flagged subTotal get a summed text box, and the rest
    ''' get an empty bordered label so the total row's lines run unbroken across the page.
    ''' </summary>
    Private Sub setupRptFooter()
        Dim sngColumnLeft As Double = 0.5 ' In Inches
        Dim rptFieldColumn As Xml.XmlNode
        Dim iFieldCount As Integer = 0
        Dim RDLReportFieldName As String

        ' With no displayed subtotal field, the footer is left untouched, including its height.
        If rptFields.SelectNodes("field[@subTotal='1' and @display='1']").Count = 0 Then Exit Sub

        Dim footer As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = rpt.ReportFooter1
        footer.Height = 0.5

        Dim lbl As New GrapeCity.ActiveReports.SectionReportModel.Label
        lbl.Text = "Grand Total "

        lbl.Top = 0
        lbl.Left = 0
        lbl.Width = 2
        lbl.Height = 0.2
        footer.Controls.Add(lbl)


        Dim oColumn As New GrapeCity.ActiveReports.SectionReportModel.TextBox

        ' vLeft starts at the Decimal default of 0, so the cells begin at the left margin like the
        ' detail columns.
        Dim vLeft As Decimal
        ' This loop walks the same displayed fields in the same order as the detail layout, so
        ' each footer cell sits under its detail column.
        For Each rptFieldColumn In rptFields.SelectNodes("field[@display='1']")
            iFieldCount = iFieldCount + 1
            If XMLGetAttrValue(rptFieldColumn, "subTotal") = "1" Then
                RDLReportFieldName = XMLGetAttrValue(rptFieldColumn, "name")
                oColumn = New GrapeCity.ActiveReports.SectionReportModel.TextBox

                With oColumn
                    .Name = "ReportFooterText" & CStr(iFieldCount)
                    .Top = 0.21
                    .Left = vLeft
                    .Width = Convert.ToDecimal(XMLGetAttrValue(rptFieldColumn, "printWidth")) - 0.01
                    .Height = 0.2
                    .CanGrow = True
                    .CanShrink = False

                    If (exportType = ReportRunManager.exportType.EXCEL) Then
                        .WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                    End If
                    .MultiLine = True
                    .Border.TopColor = System.Drawing.Color.Black
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                    .Border.BottomColor = System.Drawing.Color.Black
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double

                    .DataField = RDLReportFieldName
                    ' Sum combined with GrandTotal makes the box total the bound field across the
                    ' whole report. SummaryRunning None means no running total is built up across
                    ' groups.
                    .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                    .SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal

                    .Alignment = CType(getColumnAlignment(XMLGetAttrValue(rptFieldColumn, "dataType")), GrapeCity.ActiveReports.Document.Section.TextAlignment)
                    .VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle

                    Select Case XMLGetAttrValue(rptFieldColumn, "dataType") 'display format string based on datatype
                        ' Only numeric, money and number totals get a format. "integer" is not
                        ' listed here, so integer totals keep the default format.
                        Case "numeric", "money", "number"
                            .OutputFormat = NUMERIC_RATE_2
                        Case "date"
                            If exportType = ReportRunManager.exportType.EXCEL Then
                                'Format from word.vb's thisDocument_MailMerge event up front.
                                .OutputFormat = "M/d/yyyy"
                            Else
                                .OutputFormat = DATE_OUTPUT_FORMAT
                            End If

                    End Select
                    ' We set the control's value information
                    .Text = RDLReportFieldName
                    ' The Name suffix is the field's position among displayed fields, so it
                    ' matches the DetailCtl number of the same column.
                    footer.Controls.Add(oColumn)
                End With
            Else
                'Add Label For item so to make same height as the column with the subtotal in it -- following example of detail'

                lbl = New GrapeCity.ActiveReports.SectionReportModel.Label
                ' Blank placeholder cells use the same height, borders and wrap setting as the
                ' total boxes so the row lines up.
                lbl.Name = "ReportFooterLabel" & CStr(iFieldCount)
                lbl.Top = 0.21
                lbl.Left = vLeft
                lbl.Width = Convert.ToDecimal(XMLGetAttrValue(rptFieldColumn, "printWidth")) - 0.01
                lbl.Height = 0.2
                lbl.Text = ""
                If (exportType = ReportRunManager.exportType.EXCEL) Then
                    lbl.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                End If

                lbl.Border.TopColor = System.Drawing.Color.Black
                lbl.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                lbl.Border.BottomColor = System.Drawing.Color.Black
                lbl.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double

                lbl.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                footer.Controls.Add(lbl)

            End If
            ' Increment Width
            vLeft += Convert.ToDecimal(XMLGetAttrValue(rptFieldColumn, "printWidth"))

        Next

    End Sub

    'REPORT FOOTER
    'Add Printed on
    Private Sub setupExcelDatePrinted()

        ' Only for companies whose preferences carry this customization

        d.RemoveParameters(False)
        ' The preference row is read for the current company. The printed-on line is added only
        ' when the row is missing or its Customizations text (lowercased, null treated as empty)
        ' contains the marker checked below.
        Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
        If row IsNot Nothing Then
            Dim s = LCase(OverrideNull(row("Customizations"), ""))
            ' An empty Then branch with an Exit in the Else: the method continues only when the
            ' marker is found.
            If InStr(s, "bgb") > 0 Then
            Else
                Exit Sub
            End If
        End If

        Dim footer As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = rpt.ReportFooter1
        ' This sets the same footer object as setupRptFooter, which uses 0.5. Whichever of the two
        ' runs last decides the final height.
        footer.Height = 1

        Dim lbl1 As New GrapeCity.ActiveReports.SectionReportModel.Label
        lbl1.Text = "Printed on " & Now.ToShortDateString

        ' Placed at 0.5 inches, below the grand-total row, which ends at 0.41.
        lbl1.Top = 0.5
        lbl1.Left = 0
        lbl1.Width = 2
        lbl1.Height = 0.2
        footer.Controls.Add(lbl1)

    End Sub

    ''' <summary>
    ''' Maps a field dataType to horizontal alignment: dates are centred, numeric, money and number
    ''' are right aligned, and everything else, including unknown types, is left aligned.
    ''' </summary>
    Private Function getColumnAlignment(ByVal DataType As String) As GrapeCity.ActiveReports.Document.Section.TextAlignment
        Select Case DataType
            Case "string"
                Return GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            Case "date"
                Return GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            Case "numeric", "money", "number"
                Return GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
            Case Else
                Return GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        End Select
    End Function

    ''' <summary>
    ''' Changes dt in place before it is bound. For each displayed date or time field whose format
    ''' is LocalTime, LocalDateTime or LocalDate, it converts every non-null value to local time and
    ''' stores it back as text. For non-dynamic reports it also trims every non-null string value.
    ''' </summary>
    Private Sub convertUTCTimes()

        Dim fNameFromXML As String = ""
        Dim fName As String
        Dim dr As DataRowView

        'check fields where data type is date and time
        Dim dvdt As New DataView
        Dim node As XmlNode
        Dim xNode As XmlNode

        'Convert UTC to Local
        Dim dtLocal As Date
        Dim fn As New Functions()
        Dim convertToLocalTime As Boolean

        Dim formatStr As String
        ' The format lookup mirrors setupRptDetailSection: dynamic reports read formatString from
        ' the field node, and others read it from the rptView node found by the underscored name.
        For Each node In rptFields.SelectNodes("field[@display='1']")
            If isDynamicReport Then
                fNameFromXML = XMLGetAttrValue(node, "name")
                formatStr = XMLGetAttrValue(node, "formatString")
            Else
                fNameFromXML = XMLGetAttrValue(node, "name")
                fName = fNameFromXML.Replace(" ", "_").Replace("(", "_").Replace(")", "_")
                xNode = rptView.DocumentElement.SelectSingleNode(fName)
                If IsNothing(xNode) = False Then
                    formatStr = XMLGetAttrValue(xNode, "formatString")
                Else
                    formatStr = ""
                End If
            End If

            ' Only the Local-prefixed formats convert. ShortTime and ShortDateTime values are left
            ' exactly as stored.
            If (XMLGetAttrValue(node, "dataType") = "date" Or XMLGetAttrValue(node, "dataType") = "time") Then
                convertToLocalTime = False
                Select Case formatStr
                    Case "LocalTime" : convertToLocalTime = True
                    Case "LocalDateTime" : convertToLocalTime = True
                    Case "LocalDate" : convertToLocalTime = True
                    Case Else : convertToLocalTime = False
                End Select

                dvdt = New DataView(dt)
                If convertToLocalTime Then
                    For Each dr In dvdt
                        If Not IsDBNull(dr.Item(fNameFromXML)) Then
                            dtLocal = CType(dr.Item(fNameFromXML), DateTime)
                            ' Without s the value is not converted, but it is still rewritten as
                            ' text.
                            If s IsNot Nothing Then
                                ' The target zone comes from s.TimeZoneIndex. The remaining
                                ' arguments are fixed constants passed to Functions.ToLocalTime.
                                dtLocal = fn.ToLocalTime(dtLocal, CInt(Me.s.TimeZoneIndex), -1, #1/1/1900#)
                            End If
                            ' dtLocal.ToString writes a culture-dependent text form of the date
                            ' back into the row, so the column must accept the written value.
                            dr.Item(fNameFromXML) = dtLocal.ToString
                        End If
                    Next
                End If
            End If

            ' Trim whitespace off of strings (JT # 2985)
            If Not isDynamicReport Then
                If XMLGetAttrValue(node, "dataType") = "string" Then
                    dvdt = New DataView(dt)
                    For Each dr In dvdt
                        If Not IsDBNull(dr.Item(fNameFromXML)) Then
                            Dim tempStr As String = CType(dr.Item(fNameFromXML), String)
                            tempStr = tempStr.Trim()
                            dr.Item(fNameFromXML) = tempStr
                        End If
                    Next
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Attaches hidePageHeaders to every page header and page footer of the given report. For
    ''' export types other than 2, it also stops group headers from repeating on each page.
    ''' </summary>
    Private Sub addPageHeaderFooterEventHandlers(Optional ByVal rpt As GrapeCity.ActiveReports.SectionReport = Nothing)
        ' Sections are read from the parameter, not the rpt field, so the caller must pass the
        ' report whose sections are to be wired.
        Dim reptSections As GrapeCity.ActiveReports.SectionCollection = rpt.Sections
        Dim reptSection As GrapeCity.ActiveReports.SectionReportModel.Section

        For Each reptSection In reptSections
            If reptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader Or reptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageFooter Then
                AddHandler reptSection.Format, AddressOf hidePageHeaders
            End If
            If exportType <> 2 And reptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.GroupHeader Then
                Dim asx As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = reptSection
                asx.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
            End If
        Next
    End Sub
    ''' <summary>
    ''' Format handler for page sections. With export type 2 it leaves them alone. Otherwise every
    ''' page footer is hidden, and the page header shows on page 1 only, judged by the rpt field's
    ''' PageNumber.
    ''' </summary>
    Private Sub hidePageHeaders(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As GrapeCity.ActiveReports.SectionReportModel.Section
        s = CType(sender, GrapeCity.ActiveReports.SectionReportModel.Section)
        If Me.exportType = 2 Then
            Exit Sub
        End If
        If s.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageFooter Then
            s.Visible = False
        ElseIf s.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader Then
            If rpt.PageNumber > 1 Then
                s.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overridable factory for the report object: derived classes can supply another template, and
    ''' every layout method works on whatever rpt holds afterward.
    ''' </summary>
    Protected Overridable Sub createRpt()
        rpt = New rptTemplate
    End Sub

    ''' <summary>
    ''' Returns an SQL fragment starting with " AND " to append to a WHERE clause, or an empty
    ''' string when no GL company restriction applies. The user and company keys are concatenated
    ''' into the text as-is.
    ''' </summary>
    Protected Function getRestrictGLCompanyWhereClause(ByVal hideFields As String, ByVal allowNullGLCompany As String, ByVal GLCompanyAccessEntity As String) As String
        Dim restrictGLCompanyWhereClause As String
        Dim GLCompanyField As String = ""
        restrictGLCompanyWhereClause = ""

        If GLCompanyAccessEntity.Length > 0 Then
            ' A logged administrator gets no restriction at all when an access entity is given.
            If Me.s.Session("LoggedAdministrator") = 1 Then
                Return ""
            Else
                ' The key column is the entity name minus its first character plus "Key". For
                ' example, tProject gives ProjectKey.
                Dim tlen As Integer = GLCompanyAccessEntity.Length - 1
                GLCompanyField = GLCompanyAccessEntity.Substring(1, tlen)
                GLCompanyField += "Key"
                ' tCompanyDetail is checked as tCompany and filtered on GLCompanyKey. tClient
                ' keeps ClientKey as its column but is checked against the tCompany access
                ' entries.
                If GLCompanyAccessEntity = "tCompanyDetail" Then
                    GLCompanyAccessEntity = "tCompany"
                    GLCompanyField = "GLCompanyKey"
                End If
                If GLCompanyAccessEntity = "tClient" Then
                    GLCompanyAccessEntity = "tCompany"
                End If
                restrictGLCompanyWhereClause = " AND ( "
                restrictGLCompanyWhereClause &= GLCompanyField & " IN ("
                restrictGLCompanyWhereClause &= " SELECT glca.EntityKey "
                restrictGLCompanyWhereClause &= " FROM tUserGLCompanyAccess uglca (nolock) "
                restrictGLCompanyWhereClause &= " INNER JOIN tGLCompanyAccess glca (nolock) "
                ' Only the entity name is escaped. A key column is allowed when its value appears
                ' among the access entries of any GL company the user has, within the current
                ' company.
                restrictGLCompanyWhereClause &= " ON uglca.GLCompanyKey = glca.GLCompanyKey AND glca.Entity = '" & SQLEscape(GLCompanyAccessEntity) & "' "
                restrictGLCompanyWhereClause &= " WHERE uglca.UserKey = " & Me.userKey
                restrictGLCompanyWhereClause &= " AND glca.CompanyKey = " & Me.companyKey
                restrictGLCompanyWhereClause &= " )) "
                Return restrictGLCompanyWhereClause
            End If
        Else

            'does GL company selection apply
            If InStr(hideFields, "GLCompanyKey") = 0 Then
                Return restrictGLCompanyWhereClause
            End If

            'has a GL company already been selected already been applied
            If InStr(Me.restrictWhereClause, "GLCompanyKey") > 0 Then
                Return restrictGLCompanyWhereClause
            End If

            'An where clause to give access to null
            allowNullGLCompany = UCase(allowNullGLCompany)
            ' The flag is matched case-insensitively against 1, YES and TRUE. When it matches,
            ' rows with a null GLCompanyKey also pass the filter.
            If allowNullGLCompany = "1" Or allowNullGLCompany = "YES" Or allowNullGLCompany = "TRUE" Then
                restrictGLCompanyWhereClause = " AND (GLCompanyKey IS NULL OR GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & Me.userKey & ")) "
            Else
                restrictGLCompanyWhereClause = " AND (GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & Me.userKey & ")) "
            End If
            Return restrictGLCompanyWhereClause
        End If
    End Function
End Class
End Namespace
