' Builds the summary footer row of a section report from the field list in rptFields, rewrites
' flagged date columns of the loaded DataTable dt into the user's local time, and wires format
' handlers that hide page headers and footers after the first page. It also resends logged emails
' and precomputes SQL date-condition fragments from the user's local "today". It builds the GL
' company access JOIN and WHERE fragments that restrict report rows, and it supplies comparers for
' sorting report and field lists by name. The methods share class state (rpt, rptFields,
' exportType, dt, columnInfo, permissions, userKey, companyKey, restrictWhereClause), so that
' state must be populated before they run.
Imports System
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Collections
Imports System.Web
Imports System.Data
Imports GrapeCity
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Data
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Chart
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.PageReportModel
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework


Imports WJDB = GALTEVIO.Framework.DB.NET.Legacy
Imports DB = GALTEVIO.Framework.DB.Legacy
Imports u = GALTEVIO.Framework.Utility.Legacy.Core
Imports sys = GALTEVIO.Framework.System.Legacy
Imports wjio = GALTEVIO.Framework.IO.Legacy
Imports DT = GALTEVIO.Framework.DateTime.Legacy

Imports SMTP = GALTEVIO.Framework.SMTP

Namespace Reports.Framework.Platinum

    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Declarations"


#End Region

#Region "Reporting Functions"


        ''' <summary>
        ''' Lays out one footer control per displayed field, left to right, each starting where the
        ''' previous one ended. Fields with subTotal "1" get a bound summary textbox. All other
        ''' displayed fields get an empty label with the same borders, so the top and double bottom
        ''' rules run unbroken across the row. For example, printWidths 1.5 and 2 give controls at
        ''' Left 0 (Width 1.49) and Left 1.5 (Width 1.99).
        ''' </summary>
        Private Sub setupRptFooter()
            Dim Srpt As New ReportFooter
            Dim txtFtr As GrapeCity.ActiveReports.SectionReportModel.TextBox
            Dim lblFtr As GrapeCity.ActiveReports.SectionReportModel.Label
            Dim intFtrNdx As Integer = 0
            Dim strFtrField As String
            Dim lngLeft As Decimal
            Dim lngWidth As Double = 0.5
            Dim showgrandtotal As Boolean = False

            ' Controls are added to the template's own ReportFooter1 section, so they appear in
            ' the report that is actually run.
            Srpt = CType(rpt.ReportFooter1, ReportFooter)

            Srpt.Height = 0.5
            lngLeft = 0

            Dim objField As ASObject
            For Each objField In rptFields("children")
                ' Fields whose display is not 1 add no control and do not advance lngLeft, so
                ' hidden columns take no horizontal space.
                If objField("display") = 1 Then
                    If objField("subTotal") = "1" Then

                        txtFtr = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                        intFtrNdx = intFtrNdx + 1
                        ' Column names are sanitized the same way in convertUTCTimes, so DataField
                        ' matches the data column name. For example, "Net (USD)" becomes
                        ' "Net__USD_".
                        strFtrField = DirectCast(objField("name"), System.String).Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").replace(".", "_")


                        txtFtr = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                        ' intFtrNdx counts only subtotal textboxes and is part of the control
                        ' name, which keeps each name distinct.
                        txtFtr.Name = "ReportFooter" & intFtrNdx & strFtrField
                        txtFtr.Top = 0.21
                        txtFtr.Left = lngLeft
                        ' Subtracting 0.01 from the width leaves a small gap, so adjacent footer
                        ' controls do not touch at their shared edge.
                        txtFtr.Width = CType(u.OverrideBlank(objField("printWidth"), CDbl(1), "", CShort(2)), System.Decimal) - 0.01
                        txtFtr.Height = 0.2
                        txtFtr.CanGrow = True
                        txtFtr.CanShrink = False
                        ' Word wrap is set only for Excel export; other export types keep the
                        ' textbox's default wrap mode.
                        If exportType = ReportRunManager.exportType.EXCEL Then txtFtr.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                        txtFtr.MultiLine = True

                        txtFtr.Border.TopColor = Color.Black
                        txtFtr.Border.TopStyle = BorderLineStyle.Solid
                        txtFtr.Border.BottomColor = Color.Black
                        txtFtr.Border.BottomStyle = BorderLineStyle.[Double]
                        txtFtr.DataField = strFtrField

                        ' The subTotalBy code is read with "6" as the OverrideBlank fallback: "6"
                        ' maps to Sum, "1" to Avg, "4" to Max and "5" to Min. Any other code
                        ' leaves SummaryFunc at the control's default.
                        If (u.OverrideBlank(objField("subTotalBy"), "6")) = "6" Then
                            txtFtr.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
                        ElseIf (u.OverrideBlank(objField("subTotalBy"), "6")) = "1" Then
                            txtFtr.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
                        ElseIf (u.OverrideBlank(objField("subTotalBy"), "6")) = "4" Then
                            txtFtr.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Max
                        ElseIf (u.OverrideBlank(objField("subTotalBy"), "6")) = "5" Then
                            txtFtr.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Min
                        End If


                        ' The summary is a subtotal with no running accumulation across groups or
                        ' pages.
                        txtFtr.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
                        txtFtr.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal

                        txtFtr.Alignment = getColumnAlignment(objField("dataType"))

                        txtFtr.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                        ' Numeric types get NUMERIC_RATE_2 and dates get DATE_OUTPUT_FORMAT. Any
                        ' other data type keeps the textbox's default output.
                        Select Case objField("dataType")
                            Case "numeric", "money", "number"

                                txtFtr.OutputFormat = NUMERIC_RATE_2
                            Case "date"
                                txtFtr.OutputFormat = DATE_OUTPUT_FORMAT
                        End Select

                        txtFtr.Text = strFtrField

                        Srpt.Controls.Add(txtFtr)
                    Else
                        ' An empty label keeps the column's slot and borders without showing a
                        ' value.
                        lblFtr = New GrapeCity.ActiveReports.SectionReportModel.Label
                        lblFtr.Top = 0.21
                        lblFtr.Left = lngLeft
                        lblFtr.Width = CType(u.OverrideBlank(objField("printWidth"), CDbl(1), "", CShort(2)), System.Decimal) - 0.01
                        lblFtr.Height = 0.2
                        lblFtr.Text = ""
                        If exportType = ReportRunManager.exportType.EXCEL Then lblFtr.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                        lblFtr.Border.TopColor = Color.Black
                        lblFtr.Border.TopStyle = BorderLineStyle.Solid
                        lblFtr.Border.BottomColor = Color.Black
                        lblFtr.Border.BottomStyle = BorderLineStyle.[Double]

                        lblFtr.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                        Srpt.Controls.Add(lblFtr)
                    End If

                    ' The same printWidth used for Width advances the left edge, which keeps every
                    ' control aligned to its column's running offset.
                    lngLeft = lngLeft + CType(u.OverrideBlank(objField("printWidth"), CDbl(1), "", CShort(2)), Decimal)
                End If
            Next objField
            If showgrandtotal = True Then
                lblFtr = New GrapeCity.ActiveReports.SectionReportModel.Label
                lblFtr.Text = "Grand Total "

                lblFtr.Top = 0
                lblFtr.Left = 0
                lblFtr.Width = 2
                lblFtr.Height = 0.2
                Srpt.Controls.Add(lblFtr)
            End If


        End Sub
        ''' <summary>
        ''' Maps a field data type to text alignment. Strings and html are left, dates are centered,
        ''' and numeric, money and number are right. Any unlisted type, including Nothing, falls
        ''' through to Left.
        ''' </summary>
        Private Function getColumnAlignment(ByVal DataType As String) As GrapeCity.ActiveReports.Document.Section.TextAlignment
            Select Case DataType
                Case "string", "html"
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
        ''' Walks the displayed fields and, for date fields whose format string asks for local time,
        ''' replaces every non-null cell of that column in dt with the converted value as text.
        ''' Dynamic reports read the format string from the field object itself. Other reports look
        ''' it up in columnInfo under the sanitized column name, and a missing entry means no
        ''' conversion.
        ''' </summary>
        Private Sub convertUTCTimes()
            Dim objField As ASObject
            Dim viewname As String
            Dim strFieldName As String = ""
            Dim formatString As String
            Dim objFieldToFormat As ASObject
            Dim dvTZ As New DataView
            Dim ff As New GALTEVIO.Framework.Functions
            For Each objField In rptFields("children")
                If (objField("display") = 1) Then
                    If (isDynamicReport) Then
                        formatString = objField("formatString")
                    Else
                        viewname = objField("name")
                        strFieldName = viewname.Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").replace(".", "_")
                        objFieldToFormat = columnInfo(strFieldName)
                        If Not IsNothing(objFieldToFormat) Then
                            formatString = u.OverrideBlank(objFieldToFormat("formatString"))
                        Else
                            formatString = ""
                        End If
                    End If
                    Dim isLocalTime As Boolean = False
                    ' The data type is lowercased before comparison, so "Date" and "DATE" also
                    ' qualify.
                    If u.OverrideBlank(objField("dataType")).ToLower = "date" Then
                        ' Only the exact format strings LocalTime, LocalDateTime and LocalDate
                        ' trigger conversion, and the match is case sensitive.
                        Select Case formatString
                            Case "LocalTime"
                                isLocalTime = True
                            Case "LocalDateTime"
                                isLocalTime = True
                            Case "LocalDate"
                                isLocalTime = True
                            Case Else
                                isLocalTime = False
                        End Select

                        ' Edits made through the DataView's rows write into dt itself.
                        dvTZ = New DataView(dt)
                        Dim row As DataRowView
                        If isLocalTime Then
                            For Each row In dvTZ
                                If Not IsDBNull(row(strFieldName)) Then
                                    Dim dateValue As Date = row(strFieldName)

                                    ' When s is Nothing, the time zone conversion is skipped, but
                                    ' the value is still rewritten as text below.
                                    If Not s Is Nothing Then
                                        ' The user's TimeZoneIndex from permissions selects the
                                        ' target zone for the conversion.
                                        dateValue = ff.ToLocalTime(dateValue, CInt(permissions.TimeZoneIndex), -1, #1/1/1900#)
                                    End If
                                    ' The cell is written back using Date.ToString, so its text
                                    ' follows the current culture's date format rather than
                                    ' DATE_OUTPUT_FORMAT.
                                    row(strFieldName) = dateValue.ToString
                                End If
                            Next
                        End If

                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' The rpt parameter shadows the class field rpt, so the sections walked here belong to the
        ''' report passed in. Page header and page footer sections get hidePageHeaders as their
        ''' Format handler. For every export type except 2, group headers are set to
        ''' RepeatStyle.None so they are not reprinted on continuation pages.
        ''' </summary>
        Private Sub addPageHeaderFooterEventHandlers(Optional ByVal rpt As SectionReport = Nothing)
            Dim sections As SectionCollection = rpt.Sections
            Dim rptSection As GrapeCity.ActiveReports.SectionReportModel.Section
            For Each rptSection In sections
                If rptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader _
                    Or rptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.PageFooter Then

                    AddHandler rptSection.Format, AddressOf hidePageHeaders


                End If
                If exportType <> 2 And rptSection.Type = GrapeCity.ActiveReports.Document.Section.SectionType.GroupHeader Then

                    Dim header As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = CType((rptSection), GrapeCity.ActiveReports.SectionReportModel.GroupHeader)
                    header.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None

                End If
            Next rptSection
        End Sub
        ''' <summary>
        ''' Runs on each Format of a page header or footer. Export type 2 leaves both visible.
        ''' Otherwise the page footer is always hidden, and the page header is shown only on page 1.
        ''' The page number is read from the class field rpt, not from the sender's report, so the
        ''' two must be the same report.
        ''' </summary>
        Private Sub hidePageHeaders(ByVal sender As Object, ByVal e As EventArgs)
            Dim rptSection As GrapeCity.ActiveReports.SectionReportModel.Section = CType((sender), GrapeCity.ActiveReports.SectionReportModel.Section)
            If exportType = 2 Then Return
            Select Case rptSection.Type
                Case GrapeCity.ActiveReports.Document.Section.SectionType.PageFooter
                    rptSection.Visible = False
                Case GrapeCity.ActiveReports.Document.Section.SectionType.PageHeader
                    If rpt.PageNumber > 1 Then rptSection.Visible = False
            End Select
        End Sub

        ''' <summary>
        ''' Resends each logged email whose key is listed in parms("emailSendLogKeys"). For each
        ''' key, the stored message is reloaded and sent again through SMTP with that key passed
        ''' along. If initRequest fails, the response it prepared is returned untouched. Keys with
        ''' no stored row are skipped silently.
        ''' </summary>
        Public Function resendEmails(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response
            Dim keys As Array = parms("emailSendLogKeys")

            For Each key As Long In keys
                ' Parameters are cleared on every pass; otherwise those of the previous key would
                ' still be attached to the next query.
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, CShort(0), CShort(0))
                d.AddParameter("@EmailSendLogKey", key, CShort(0), CShort(0))
                Dim row As DataRow = d.ExecuteDataRow("sptEmailSendLogGetMessage")
                If Not row Is Nothing Then
                    Dim mailer As New SMTP(companyKey, userKey)
                    With mailer
                        .From = u.OverrideNull(row("EmailFromAddress"))
                        .AddTo(u.OverrideNull(row("EmailToAddress")), "")
                        .Subject = u.OverrideNull(row("Subject"))
                        .SetHTMLBody(u.OverrideNull(row("Body")))
                        .SendMail("", "", 0L, False, key, True, True)
                    End With

                End If
            Next
            Return setResponse()
        End Function

        ''' <summary>
        ''' Users_Today is the current date and time in the user's time zone. Each CONDITION string
        ''' is a SQL comparison fragment ready to append after a date column. Month and year starts
        ''' use the unpadded month number, so March renders as year-3-01, while the end bound uses
        ''' yyyy-MM-dd.
        ''' </summary>
        Private Sub SetUserDates()

            Users_Today = u.ToLocalTime(Now.ToUniversalTime, CInt(timeZoneIndex), -1, #1/1/1900#, False)   'Now must be converted to Universal time before calling ToLocalTime()

            Dim strDate As String = Format(Users_Today, "yyyy-MM-dd")

            MONTH_TO_DATE_CONDITION = " BETWEEN '" & Users_Today.Year & "-" & Users_Today.Month & "-01" _
                & "' AND '" & strDate & "'"
            YEAR_TO_DATE_CONDITION = " BETWEEN '" & Users_Today.Year & "-01-01" _
                & "' AND '" & strDate & "'"
            TODAY_CONDITION = " = '" & strDate & "'"
            ON_OR_AFTER_TODAY_CONDITION = " >= '" & strDate & "'"
            AFTER_TODAY_CONDITION = " > '" & strDate & "'"
            ' "On or before today" is written as less than tomorrow's date, so values with a time
            ' later today still match.
            ON_OR_BEFORE_TODAY_CONDITION = " < '" & Format(Users_Today.AddDays(1), "yyyy-MM-dd") & "'"
            BEFORE_TODAY_CONDITION = " < '" & strDate & "'"
            YESTERDAY_CONDITION = " = '" & Format(Users_Today.AddDays(-1), "yyyy-MM-dd") & "'"
            TOMORROW_CONDITION = " = '" & Format(Users_Today.AddDays(1), "yyyy-MM-dd") & "'"
        End Sub

        ''' <summary>
        ''' Subclasses override this method to supply a different report template; by default it is
        ''' rptTemplate.
        ''' </summary>
        Protected Overridable Sub createRpt()

            Me.rpt = New rptTemplate
        End Sub

        ''' <summary>
        ''' Returns a JOIN fragment that limits rows to GL companies the user can access. With an
        ''' access entity, administrators get no restriction. Other users get an INNER JOIN on the
        ''' distinct entity keys granted through their GL company access. Without an entity, a join
        ''' is added only when hideFields mentions GLCompanyKey and restrictWhereClause does not
        ''' already filter on it.
        ''' </summary>
        Protected Function getRestrictGLCompanyFromClause(ByVal hideFields As String, ByVal allowNullGLCompany As String _
            , ByVal GLCompanyAccessEntity As String, ByVal rptViewName As String) As String

            Dim restrictFromClause As String = ""
            Dim restrictKey As String = ""

            If GLCompanyAccessEntity.Length > 0 Then
                If permissions.Admin Then
                    'user is administrator... do not restrict output!
                    Return ""
                Else
                    ' The key column is the entity name without its first character, followed by
                    ' GRAPH_TYPE_KEY_METRICS. For example, "tProject" gives "Project" plus that
                    ' suffix.
                    Dim c As Integer = GLCompanyAccessEntity.Length - 1
                    restrictKey = GLCompanyAccessEntity.Substring(1, c)
                    restrictKey &= GRAPH_TYPE_KEY_METRICS

                    ' tCompanyDetail and tClient are both looked up as tCompany entries. Only
                    ' tCompanyDetail also switches the join column to GLCompanyKey; tClient keeps
                    ' its derived key name.
                    If GLCompanyAccessEntity = "tCompanyDetail" Then
                        GLCompanyAccessEntity = "tCompany"
                        restrictKey = "GLCompanyKey"
                    End If

                    If GLCompanyAccessEntity = "tClient" Then
                        GLCompanyAccessEntity = "tCompany"
                    End If

                    restrictFromClause = " INNER JOIN ("
                    restrictFromClause &= " SELECT DISTINCT glca.EntityKey "
                    restrictFromClause &= " FROM tUserGLCompanyAccess uglca (nolock) "
                    restrictFromClause &= " INNER JOIN tGLCompanyAccess glca (nolock) "
                    ' Single quotes in the entity name are doubled, and the key column is
                    ' bracket-quoted, so neither can end its literal or identifier early.
                    restrictFromClause &= " ON uglca.GLCompanyKey = glca.GLCompanyKey AND glca.Entity = '" & GLCompanyAccessEntity.Replace("'", "''") & "' "
                    restrictFromClause &= " WHERE uglca.UserKey = " & userKey
                    restrictFromClause &= " AND glca.CompanyKey = " & companyKey
                    restrictFromClause &= " ) glcAcc ON glcAcc.EntityKey = " & quoteIdentifier(restrictKey)

                    Return restrictFromClause
                End If
            Else
                If InStr(hideFields, "GLCompanyKey") = 0 Then Return restrictFromClause

                If InStr(restrictWhereClause, "GLCompanyKey") > 0 Then Return restrictFromClause

                allowNullGLCompany = UCase(allowNullGLCompany)

                ' When null GL companies are allowed, the join is a LEFT JOIN. The matching filter
                ' comes from getRestrictGLCompanyWhereClause. The INNER JOIN form instead drops
                ' rows whose GLCompanyKey the user cannot access, including null ones.
                If allowNullGLCompany = "1" Or allowNullGLCompany = "YES" Or allowNullGLCompany = "TRUE" Then
                    restrictFromClause = " LEFT JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON " & quoteIdentifier(rptViewName) & ".GLCompanyKey = glcAcc.JoinGLCompanyKey "
                Else
                    restrictFromClause = " INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON glcAcc.JoinGLCompanyKey = " & quoteIdentifier(rptViewName) & ".GLCompanyKey "
                End If
                Return restrictFromClause
            End If
        End Function

        ''' <summary>
        ''' This is the companion to getRestrictGLCompanyFromClause and must receive the same
        ''' arguments. It returns a filter only in the allow-null, no-entity case, where it keeps
        ''' rows that match the LEFT JOIN alias glcAcc or have a null GLCompanyKey. Using it without
        ''' that FROM fragment leaves glcAcc undefined.
        ''' </summary>
        Protected Function getRestrictGLCompanyWhereClause(ByVal hideFields As String, ByVal allowNullGLCompany As String _
            , ByVal GLCompanyAccessEntity As String, ByVal rptViewName As String) As String
            If GLCompanyAccessEntity.Length > 0 Then Return "" ' use getRestrictGLCompanyFromClause instead
            If InStr(hideFields, "GLCompanyKey") = 0 Then Return ""

            If InStr(restrictWhereClause, "GLCompanyKey") > 0 Then Return ""

            allowNullGLCompany = UCase(allowNullGLCompany)

            If allowNullGLCompany = "1" Or allowNullGLCompany = "YES" Or allowNullGLCompany = "TRUE" Then
                Return "AND (glcAcc.JoinGLCompanyKey =  " & quoteIdentifier(rptViewName) & ".GLCompanyKey OR  " & quoteIdentifier(rptViewName) & ".GLCompanyKey IS NULL) "
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Wraps the name in square brackets and doubles any closing bracket, so "a]b" becomes
        ''' "[a]]b]". A dotted name is quoted as one identifier.
        ''' </summary>
        Private Shared Function quoteIdentifier(ByVal name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function
#End Region

        ''' <summary>
        ''' Plain holder of settings with empty or false defaults. Each instance gets its own Fields
        ''' Hashtable.
        ''' </summary>
        Private Class CFDirection
            Public Use As Boolean = False
            Public Fields As New Hashtable
            Public Prefix As String = ""
            Public KeyField As String = ""
            Public Entity As String = ""
            Public Label As String = ""
            Public FieldSetEntity As String = ""
        End Class

#Region " Enums "
        ''' <summary>
        ''' Filter condition codes with explicit values, so reordering the members does not change
        ''' their numbers. Several members have a matching precomputed fragment in SetUserDates.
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
            ThisWeek = 30
            ThisMonth = 31
            NextWeek = 32
            NextMonth = 33
            Tomorrow = 34
            FiscalYearToDate = 35
            LastFiscalYear = 36
            LastMonth = 37
            BeforeToday = 38
            AfterToday = 39
            FiscalQuarterToDate = 40
            LastFiscalQuarter = 41
            MyDepartment = 42
            MyOffice = 43
            LastMonthYearToDate = 44
        End Enum
#End Region

    End Class

    ''' <summary>
    ''' Orders items by their "reportName" entry using late-bound indexing, so each item must expose
    ''' a default indexer taking that key.
    ''' </summary>
    Friend Class viewNameComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Return String.Compare(x("reportName"), y("reportName"))
        End Function
    End Class

    ''' <summary>
    ''' Orders items by their "name" entry, with the same late-bound indexing requirement as
    ''' viewNameComparer.
    ''' </summary>
    Friend Class fieldNameComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Return String.Compare(x("name"), y("name"))
        End Function
    End Class

End Namespace
