' Builds the printed layout of an ActiveReports report from XML field definitions and prepares its
' data. The detail row gets one text box per displayed field, placed left to right by printWidth.
' The footer can get a grand-total row and a printed-on label. Date columns in the data table are
' shifted to local time and string columns are trimmed, and report and page headers are hidden
' after the first page. All of this works on shared class state: rptFields, rptView, rpt, dt,
' exportType, isDynamicReport and the session s. A separate method builds SQL WHERE fragments that
' limit rows to the GL companies the user may access. Because the setup methods write into rpt's
' sections, createRpt (or an override) must assign rpt before any of them run.
Imports System.Data
Imports System.Drawing
Imports DataDynamics.ActiveReports.Document
Imports System.Xml
Imports GALTEVIO.Framework.Base.Streams

Namespace Reports
    Partial Public Class Services
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Condition codes are given explicit values starting at 1, so a stored or passed integer
        ''' keeps its meaning even if members are reordered.
        ''' </summary>
        Public Enum CONDITION_TYPE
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
        End Enum

        ''' <summary>
        ''' Adds one bound text box per displayed field to the detail section and returns the total
        ''' width used. Example: printWidths 1.5 and 2.0 give boxes 1.49 and 1.99 wide at Left 0 and
        ''' 1.5, and the function returns 3.5.
        ''' </summary>
        Protected Overridable Function setupRptDetailSection() As Decimal
            Dim xTextBox As DataDynamics.ActiveReports.TextBox
            Dim xColumnLeft As Decimal = 0
            Dim sDataColumnName As String
            Dim sReportFieldName As String
            Dim rptViewElement As XmlNode
            Dim xNode As Object
            Dim decimalPlaces As Integer
            Dim formatString As String
            ' num is the 1-based position of the displayed field, used only to make control names
            ' unique.
            Dim num As Integer = 0

            ' Fields are laid out in document order, so the XML order of display='1' fields is the
            ' left-to-right column order.
            For Each xNode In rptFields.SelectNodes("field[@display='1']")
                num += 1
                With rpt.Detail1.Controls
                    sDataColumnName = XMLGetAttrValue(xNode, "name")
                    ' Dynamic reports carry the format on the field node itself, while other
                    ' reports look it up in the separate view document. On the dynamic branch
                    ' decimalPlaces is never assigned, so it stays 0.
                    If isDynamicReport Then
                        formatString = CType(XMLGetAttrValue(xNode, "formatString"), String)
                    Else
                        ' View elements are named with spaces and parentheses turned into
                        ' underscores. For example, "Amount (USD)" becomes "Amount__USD_".
                        sReportFieldName = sDataColumnName.Replace(" ", "_").Replace("(", "_").Replace(")", "_")
                        rptViewElement = rptView.DocumentElement.SelectSingleNode(sReportFieldName)
                        ' A field with no matching view element gets an empty format and 0 decimal
                        ' places, so it falls to the default numeric or date format below.
                        If Not IsNothing(rptViewElement) Then
                            formatString = CType(XMLGetAttrValue(rptViewElement, "formatString"), String)
                            decimalPlaces = OverrideBlank(XMLGetAttrValue(rptViewElement, "decimalPlaces"), 0, "")
                        Else
                            formatString = ""
                            decimalPlaces = 0
                        End If
                    End If

                    xTextBox = New DataDynamics.ActiveReports.TextBox
                    With xTextBox
                        .Top = 0.0F
                        .Left = xColumnLeft
                        ' The box is 0.01 narrower than printWidth, and the same 0.01 is added
                        ' back when advancing xColumnLeft, leaving a small gap between adjacent
                        ' columns.
                        .Width = CDec(XMLGetAttrValue(xNode, "printWidth")) - 0.01
                        .Tag = "detail"

                        ' Add Control DataFields
                        Select Case XMLGetAttrValue(xNode, "dataType")
                            Case "integer", "numeric", "money", "number"
                                ' The numeric format depends on exportType: 4 uses the NUMERIC_*
                                ' constants, 2 uses .NET "n" format strings, and any other value
                                ' only distinguishes integer from everything else.
                                Select Case exportType
                                    Case 4
                                        Select Case formatString
                                            Case "integer"
                                                .OutputFormat = NUMERIC_INTEGER

                                            Case "rate"
                                                ' Only decimalPlaces = 4 gives the 4-place rate
                                                ' format; 0, 3 and any other count all give 3
                                                ' places.
                                                Select Case decimalPlaces
                                                    Case 0
                                                        .OutputFormat = NUMERIC_RATE_3
                                                    Case 3
                                                        .OutputFormat = NUMERIC_RATE_3
                                                    Case 4
                                                        .OutputFormat = NUMERIC_RATE_4
                                                    Case Else
                                                        .OutputFormat = NUMERIC_RATE_3
                                                End Select

                                            Case Else
                                                .OutputFormat = NUMERIC_RATE_2
                                        End Select

                                    Case 2
                                        Select Case formatString
                                            Case "integer"
                                                .OutputFormat = NUMERIC_INTEGER
                                            Case "rate"
                                                Select Case decimalPlaces
                                                    Case 0
                                                        .OutputFormat = "n3"
                                                    Case 3
                                                        .OutputFormat = "n3"
                                                    Case 4
                                                        .OutputFormat = "n4"
                                                    Case Else
                                                        .OutputFormat = "n3"
                                                End Select
                                            Case Else
                                                .OutputFormat = "n"
                                        End Select
                                    Case Else
                                        Select Case formatString
                                            Case "integer"
                                                .OutputFormat = NUMERIC_INTEGER
                                            Case Else
                                                .OutputFormat = "n"
                                        End Select
                                End Select

                            Case "date"
                                ' The short and local variants of time and date-time share a
                                ' format, because any local-time conversion has already been
                                ' applied to the data by convertUTCTimes.
                                Select Case formatString
                                    Case "ShortTime"
                                        .OutputFormat = TIME_OUTPUT_FORMAT
                                    Case "LocalTime"
                                        .OutputFormat = TIME_OUTPUT_FORMAT
                                    Case "ShortDateTime"
                                        .OutputFormat = DATETIME_OUTPUT_FORMAT
                                    Case "LocalDateTime"
                                        .OutputFormat = DATETIME_OUTPUT_FORMAT
                                    Case Else
                                        ' Plain dates use the literal M/d/yyyy pattern for
                                        ' exportType 4 and DATE_OUTPUT_FORMAT otherwise.
                                        If exportType = 4 Then
                                            .OutputFormat = "M/d/yyyy"
                                        Else
                                            .OutputFormat = DATE_OUTPUT_FORMAT
                                        End If
                                End Select
                        End Select

                        .Alignment = getColumnAlignment(XMLGetAttrValue(xNode, "dataType"))

                        ' Hyphens are stripped from the column name and the position is appended,
                        ' so duplicate names still give distinct controls. For example,
                        ' "Net-Amount" in third position becomes "NetAmount-Detail3".
                        .Name = sDataColumnName.Replace("-", "") & "-Detail" & num.ToString
                        .DataField = sDataColumnName
                        .CanGrow = True
                        .CanShrink = False
                        ' With exportType 4 word wrap is turned off; the MultiLine setting below
                        ' is applied in every case.
                        If exportType = 4 Then
                            .WordWrap = False
                        End If
                        .MultiLine = True   'Allow word wrap so column is full of data
                        .VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                    End With

                    rpt.Detail1.Controls.Add(xTextBox)

                    ' Advancing by width plus 0.01 means each column starts exactly printWidth
                    ' after the previous one, matching the footer's colLeft arithmetic.
                    xColumnLeft = xColumnLeft + xTextBox.Width + 0.01

                End With
            Next
            ' The returned value is the sum of every displayed field's printWidth, or 0 when no
            ' field is displayed.
            Return xColumnLeft
        End Function

        ''' <summary>
        ''' Builds a "Grand Total" row in the report footer. Each displayed field gets a cell at the
        ''' same left offset as its detail column: a summing text box if subTotal='1', otherwise an
        ''' empty bordered label so the top and double bottom rules run across every column.
        ''' </summary>
        Private Sub setupRptFooter()
            Dim rf As DataDynamics.ActiveReports.ReportFooter
            Dim lbl As DataDynamics.ActiveReports.Label
            Dim tb As DataDynamics.ActiveReports.TextBox
            Dim num As Integer = 0
            Dim colName As String
            Dim colLeft As Decimal = 0
            Dim h As Double = 0.5

            ' Only Create the Report Footer if there are sub total fields
            Dim frFields As XmlNodeList = rptFields.SelectNodes("field[@subTotal='1' and @display='1']")
            ' Without any displayed subtotal field the footer is left untouched, including its
            ' height.
            If frFields.Count = 0 Then
                Return
            End If

            rf = rpt.ReportFooter1
            With rf
                ' This height can be raised later by setupExcelDatePrinted, which sets the same
                ' footer to 1.
                .Height = 0.5
            End With

            lbl = New DataDynamics.ActiveReports.Label
            lbl.Text = "Grand Total "
            With lbl
                .Top = 0
                .Left = 0
                .Width = 2
                .Height = 0.2
            End With
            rf.Controls.Add(lbl)

            tb = New DataDynamics.ActiveReports.TextBox

            ' num counts only subtotal fields, while colLeft advances for every displayed field,
            ' keeping cells aligned with the detail columns.
            For Each xNode As XmlNode In rptFields.SelectNodes("field[@display='1']")
                If XMLGetAttrValue(xNode, "subTotal") = "1" Then
                    num += 1
                    colName = XMLGetAttrValue(xNode, "name")

                    ' Add Total Fields
                    tb = New DataDynamics.ActiveReports.TextBox
                    With tb
                        ' Names join the running subtotal count and the column name. For example,
                        ' the first subtotal column "Amount" becomes "ReportFooter1Amount".
                        .Name = "ReportFooter" & num & colName
                        .Top = 0.21
                        .Left = colLeft
                        .Width = CDec(XMLGetAttrValue(xNode, "printWidth")) - 0.01
                        .Height = 0.2
                        .CanGrow = True
                        .CanShrink = False
                        If exportType = 4 Then
                            .WordWrap = False
                        End If
                        .MultiLine = True   'Allow word wrap so column is full of data
                        .Border.TopColor = Color.Black
                        .Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
                        .Border.BottomColor = Color.Black
                        .Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.Double
                        .DataField = colName
                        ' SubTotal summary with no running total sums the bound column once over
                        ' the whole report, which is what makes this row a grand total.
                        .SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Sum
                        .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.None
                        .SummaryType = DataDynamics.ActiveReports.SummaryType.SubTotal
                        .Alignment = getColumnAlignment(XMLGetAttrValue(xNode, "dataType"))
                        .VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle

                        ' Add Control Formats
                        Select Case XMLGetAttrValue(xNode, "dataType")
                            ' Footer numbers always use the 2-place rate format whatever the
                            ' export type, and an "integer" dataType gets no explicit format here.
                            Case "numeric", "money", "number"
                                .OutputFormat = NUMERIC_RATE_2
                            Case "date"
                                If exportType = 4 Then
                                    .OutputFormat = "M/d/yyyy"
                                Else
                                    .OutputFormat = DATE_OUTPUT_FORMAT
                                End If
                        End Select

                        .Text = colName
                    End With
                    rf.Controls.Add(tb)
                Else
                    lbl = New DataDynamics.ActiveReports.Label
                    With lbl
                        .Top = 0.21
                        .Left = colLeft
                        .Width = CDec(XMLGetAttrValue(xNode, "printWidth")) - 0.01
                        .Height = 0.2
                        .Text = ""
                        If exportType = 4 Then
                            .WordWrap = False
                        End If
                        .Border.TopColor = Color.Black
                        .Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
                        .Border.BottomColor = Color.Black
                        .Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.Double
                        .VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle
                    End With
                    rf.Controls.Add(lbl)
                End If
                ' The full printWidth is added here, the same step the detail section takes with
                ' its width plus 0.01, so footer and detail columns share left edges.
                colLeft = colLeft + CDec(XMLGetAttrValue(xNode, "printWidth"))
            Next
        End Sub

        ''' <summary>
        ''' Adds a "Printed on" label with today's short date to the report footer. The label is
        ''' added only when the company's preference row contains the checked marker in
        ''' Customizations, or when no preference row is found at all.
        ''' </summary>
        Private Sub setupExcelDatePrinted()
            Dim ht As DataDynamics.ActiveReports.ReportFooter
            Dim lbl As DataDynamics.ActiveReports.Label

            Dim r As DataRow
            Dim cust As String

            ' Parameters left on the shared data object are cleared first so they do not attach to
            ' this plain-text query.
            d.RemoveParameters(False)
            r = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
            If Not r Is Nothing Then
                ' Customizations is lowercased and null is treated as empty, so the marker match
                ' ignores case and a null column skips the label.
                cust = LCase(OverrideNull(r.Item("Customizations"), ""))
                If InStr(cust, "bgb") > 0 Then
                    'OK, create the text box
                Else
                    Exit Sub
                End If
            End If

            ht = rpt.ReportFooter1
            ' Setting Height to 1 overrides the 0.5 set by setupRptFooter. This method has to run
            ' after that one, or the footer shrinks back and the label at Top 0.5 sits on its
            ' bottom edge.
            ht.Height = 1

            lbl = New DataDynamics.ActiveReports.Label
            With lbl
                .Text = "Printed on " & Now.ToShortDateString
                ' Top 0.5 places the label below the grand-total row, which ends at 0.41 (0.21
                ' plus 0.2).
                .Top = 0.5
                .Left = 0
                .Width = 2
                .Height = 0.2
            End With
            ht.Controls.Add(lbl)
        End Sub


        ''' <summary>
        ''' Maps a field dataType to horizontal alignment: dates centred, "numeric", "money" and
        ''' "number" right-aligned, and everything else, including "integer" and unknown types,
        ''' left-aligned.
        ''' </summary>
        Private Function getColumnAlignment(ByVal DataType As String) As DataDynamics.ActiveReports.TextAlignment
            Select Case DataType
                Case "string"
                    Return DataDynamics.ActiveReports.TextAlignment.Left
                Case "date"
                    Return DataDynamics.ActiveReports.TextAlignment.Center
                Case "numeric", "money", "number"
                    Return DataDynamics.ActiveReports.TextAlignment.Right
                Case Else
                    Return DataDynamics.ActiveReports.TextAlignment.Left
            End Select
        End Function

        ''' <summary>
        ''' Rewrites values in the data table dt in place before the report binds to it. Date or
        ''' time fields whose format is LocalTime, LocalDateTime or LocalDate are converted with the
        ''' session's time zone, and for non-dynamic reports string fields are trimmed.
        ''' </summary>
        Private Sub convertUTCTimes()
            Dim sName As String
            Dim dTime As DateTime
            Dim sTime As String
            Dim dataType As String
            Dim sReportFieldName As String
            Dim rptViewElement As XmlNode
            Dim localTime As Boolean
            Dim sDateFmt As String
            Dim dv As New DataView
            Dim rowView As DataRowView
            Dim fields As XmlNodeList
            Dim xNode As XmlNode
            Dim fnc As New Functions

            ' Only displayed fields are processed, so hidden columns keep their stored values.
            fields = rptFields.SelectNodes("field[@display='1']")
            For Each xNode In fields
                With xNode
                    If isDynamicReport Then
                        sName = XMLGetAttrValue(xNode, "name")
                        sDateFmt = CType(XMLGetAttrValue(xNode, "formatString"), String)
                    Else
                        ' Get the Column Name
                        sName = XMLGetAttrValue(xNode, "name")
                        ' Replace the blank spaces and parentheses with underscores to match the elements in the View file
                        sReportFieldName = sName.Replace(" ", "_").Replace("(", "_").Replace(")", "_")

                        ' Get the DateFormat from the view
                        rptViewElement = rptView.DocumentElement.SelectSingleNode(sReportFieldName)
                        If Not IsNothing(rptViewElement) Then
                            sDateFmt = CType(XMLGetAttrValue(rptViewElement, "formatString"), String)
                        Else
                            sDateFmt = ""
                        End If
                    End If


                    ' Format strings such as "ShortDateTime" leave the column untouched, while
                    ' "LocalDate" triggers the conversion loop below.
                    If XMLGetAttrValue(xNode, "dataType") = "date" Or XMLGetAttrValue(xNode, "dataType") = "time" Then
                        localTime = False
                        Select Case sDateFmt
                            Case "LocalTime"
                                localTime = True
                            Case "LocalDateTime"
                                localTime = True
                            Case "LocalDate"
                                localTime = True
                            Case Else
                                localTime = False
                        End Select
                        ' Edits through the DataView's DataRowView write straight into the rows of
                        ' dt.
                        dv = New DataView(dt)
                        If localTime Then
                            For Each rowView In dv
                                If Not IsDBNull(rowView(sName)) Then
                                    dTime = CType(rowView(sName), Date)
                                    ' The time-zone shift needs the session's TimeZoneIndex;
                                    ' without a session the value is still written back through
                                    ' ToString but not shifted.
                                    If Not s Is Nothing Then
                                        dTime = fnc.ToLocalTime(CType(dTime, Date), s.TimeZoneIndex, -1, #1/1/1900#)
                                    End If
                                    ' The converted value is stored as its string form, so later
                                    ' formatting works on what the column makes of that string.
                                    rowView(sName) = dTime.ToString
                                End If
                            Next
                        End If
                    End If

                    ' Trimming applies only to non-dynamic reports and only when a session exists,
                    ' and null cells are skipped.
                    If Not isDynamicReport Then
                        If XMLGetAttrValue(xNode, "dataType") = "string" Then
                            dv = New DataView(dt)
                            For Each rowView In dv
                                If Not IsDBNull(rowView(sName)) Then
                                    sTime = CType(rowView(sName), String)
                                    If Not s Is Nothing Then    ' Administrative reports that never instantiate DBSession are not trimmed.
                                        sTime = sTime.Trim
                                    End If
                                    rowView(sName) = sTime
                                End If
                            Next
                        End If
                    End If
                End With

            Next


        End Sub

        ''' <summary>
        ''' Wires the header-hiding handler to the Format event of every report header and page
        ''' header section. For exports other than 2 it also stops group headers from repeating. The
        ''' sections come from the rpt argument, which hides the class's rpt field inside this
        ''' method, while hidePageHeaders later reads the field's PageNumber.
        ''' </summary>
        Private Function addPageHeaderFooterEventHandlers(Optional ByVal rpt As DataDynamics.ActiveReports.ActiveReport = Nothing)
            Dim sections As DataDynamics.ActiveReports.SectionCollection = rpt.Sections
            Dim sect As DataDynamics.ActiveReports.Section

            For Each sect In sections
                If sect.Type = DataDynamics.ActiveReports.SectionType.ReportHeader Or sect.Type = DataDynamics.ActiveReports.SectionType.PageHeader Then
                    AddHandler sect.Format, AddressOf hidePageHeaders
                End If
                If exportType <> 2 And sect.Type = DataDynamics.ActiveReports.SectionType.GroupHeader Then
                    Dim group As DataDynamics.ActiveReports.GroupHeader = CType(sect, DataDynamics.ActiveReports.GroupHeader)
                    group.RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.None
                End If
            Next
        End Function

        ''' <summary>
        ''' Runs on each Format of a report or page header. With exportType 2 every header stays
        ''' visible; otherwise the report header is always hidden and the page header shows only
        ''' while PageNumber is 1.
        ''' </summary>
        Private Function hidePageHeaders(ByVal sender As Object, ByVal e As EventArgs)
            Dim sect As DataDynamics.ActiveReports.Section = CType(sender, DataDynamics.ActiveReports.Section)

            If exportType = 2 Then Exit Function

            Select Case sect.Type
                Case DataDynamics.ActiveReports.SectionType.ReportHeader
                    sect.Visible = False
                Case DataDynamics.ActiveReports.SectionType.PageHeader
                    If rpt.PageNumber > 1 Then
                        sect.Visible = False
                    End If
            End Select

        End Function
        ''' <summary>
        ''' Overridable factory for the report object. Subclasses can supply a different template,
        ''' and it must run before any setup method that writes into rpt.
        ''' </summary>
        Protected Overridable Sub createRpt()
            rpt = New rptTemplate
        End Sub

        ''' <summary>
        ''' Returns a SQL fragment starting with " AND", to be appended to an existing WHERE clause,
        ''' or an empty string when no restriction applies.
        ''' </summary>
        Protected Function getRestrictGLCompanyWhereClause(ByVal hideFields As String, _
                                                          ByVal allowNullGLCompany As String, _
                                                          ByVal GLCompanyAccessEntity As String) _
                  As String
            Dim GLCompanyWhereClause As String = ""
            Dim EntityKey As String = ""
            ' If an access entity is given, rows are limited by that entity's key through the
            ' user's GL company access mappings. A logged administrator gets no restriction.
            If GLCompanyAccessEntity.Length > 0 Then
                If s.Session("LoggedAdministrator") = 1 Then
                    Return GLCompanyWhereClause
                End If
                Dim l As Integer = GLCompanyAccessEntity.Length - 1
                ' The key column is the entity name without its first character plus "Key". For
                ' example, "tProject" gives "ProjectKey", and "tClient" gives "ClientKey".
                EntityKey = GLCompanyAccessEntity.Substring(1, l)
                EntityKey = EntityKey & "Key"

                ' tCompanyDetail is looked up under the tCompany entity and matched on
                ' GLCompanyKey instead of the derived "CompanyDetailKey".
                If GLCompanyAccessEntity = "tCompanyDetail" Then    'Catch the tCompany GLCompanyAccessEntity which points to tCompanyDetail
                    GLCompanyAccessEntity = "tCompany"
                    EntityKey = "GLCompanyKey"
                End If

                ' tClient is also looked up under the tCompany entity but keeps its derived
                ' "ClientKey" column.
                If GLCompanyAccessEntity = "tClient" Then
                    GLCompanyAccessEntity = "tCompany"
                End If

                GLCompanyWhereClause = " AND ( "
                GLCompanyWhereClause = GLCompanyWhereClause + EntityKey + " IN ("
                GLCompanyWhereClause = GLCompanyWhereClause + " SELECT glca.EntityKey "
                GLCompanyWhereClause = GLCompanyWhereClause + " FROM tUserGLCompanyAccess uglca (nolock) "
                GLCompanyWhereClause = GLCompanyWhereClause + " INNER JOIN tGLCompanyAccess glca (nolock) "
                ' Single quotes in the entity name are doubled so it stays a valid SQL string
                ' literal.
                GLCompanyWhereClause = GLCompanyWhereClause + " ON uglca.GLCompanyKey = glca.GLCompanyKey AND glca.Entity = '" & GLCompanyAccessEntity.Replace("'", "''") & "' "
                GLCompanyWhereClause = GLCompanyWhereClause + " WHERE uglca.UserKey = " & userKey
                GLCompanyWhereClause = GLCompanyWhereClause + " AND glca.CompanyKey = " & companyKey
                GLCompanyWhereClause = GLCompanyWhereClause + " )) "
                Return GLCompanyWhereClause
            Else
                ' If we are not hiding the GLCompany why would we filter it, return blank
                If InStr(hideFields, "GLCompanyKey") = 0 Then
                    Return GLCompanyWhereClause
                End If
                ' If they are using the GLCompanyKey as a restrict clause don't add additional restrict
                If InStr(restrictWhereClause, "GLCompanyKey") > 0 Then
                    Return GLCompanyWhereClause
                End If
                ' The flag is upper-cased, so "1", "yes", "Yes" and "true" all let rows with a
                ' null GLCompanyKey through as well.
                allowNullGLCompany = UCase(allowNullGLCompany)
                If allowNullGLCompany = "1" Or allowNullGLCompany = "YES" Or allowNullGLCompany = "TRUE" Then
                    GLCompanyWhereClause = " AND (GLCompanyKey IS NULL OR GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ")) "
                Else
                    GLCompanyWhereClause = " AND (GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ")) "
                End If
                Return GLCompanyWhereClause
            End If
        End Function

    End Class
End Namespace
