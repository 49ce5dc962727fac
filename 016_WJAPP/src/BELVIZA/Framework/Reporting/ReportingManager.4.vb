Imports System.Web
Imports GALTEVIO.Framework.Reporting
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework.DBFunctions
Imports System.Data.Odbc
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine


Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Design
Imports DataDynamics.ActiveReports.Export
Imports DataDynamics.ActiveReports.Export.Pdf

Imports DataDynamics.ActiveReports.ExportProviders
Imports DataDynamics.ActiveReports.Document
Imports System.Drawing.Printing

Namespace WJAPP.Framework.Reporting
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "  Dynamic Report Shared Functions  "

        Private Sub convertUTCTimes()
            Dim localTime As Boolean
            Dim fieldName As String
            Dim fixedFieldName As String
            Dim formatString As String
            Dim dv As New DataView
            Dim fieldPair As ASObject
            Dim rptField As ASObject
            Dim fn As New GALTEVIO.Framework.Functions
            Dim dtLocal As DateTime

            For Each fieldPair In CType(rptFields("children"), System.Collections.IEnumerable)
                '  Reporting DB fields are named without spaces and parentheses -- fix actual DB or parse out
                '  dynamic report -> fieldPair("name") looks like # of Days
                If fieldPair("display") = 1 Then
                    fieldName = CStr(fieldPair("name"))
                    ' Field names are normalized before the lookup so they match the reporting
                    ' columns, e.g. "# of Days (Net)" becomes "#_of_Days__Net_".
                    fixedFieldName = fieldName.Replace("-", "_")
                    fixedFieldName = fixedFieldName.Replace(" ", "_")
                    fixedFieldName = fixedFieldName.Replace("(", "_")
                    fixedFieldName = fixedFieldName.Replace(")", "_")
                    If isDynamicReport Then
                        formatString = CStr(fieldPair("formatString"))
                    Else
                        rptField = CType(findNode(rptView("children"), fixedFieldName), ASObject)
                        If Not IsNothing(rptField) Then
                            formatString = CStr(rptField("formatString"))
                        Else
                            formatString = ""
                        End If
                    End If
                    If fieldPair("dataType") = "date" Then
                        localTime = False
                        ' Only these three format strings trigger conversion; any other format, or
                        ' an empty one when no view field matches, leaves the column untouched.
                        Select Case formatString
                            Case "LocalTime"
                                localTime = True
                            Case "LocalDateTime"
                                localTime = True
                            Case "LocalDate"
                                localTime = True
                            Case Else
                                localTime = False
                        End Select
                        dv = New DataView(dt)
                        If localTime Then
                            For Each dr As DataRowView In dv
                                If Not IsDBNull(dr(fixedFieldName)) Then
                                    dtLocal = CDate(dr(fixedFieldName))
                                    ' Without a session the value is not shifted, but it is still
                                    ' rewritten as text below.
                                    If Not s Is Nothing Then
                                        dtLocal = fn.ToLocalTime(dtLocal, CInt(permissions.TimeZoneIndex), -1, #1/1/1900#)
                                    End If
                                    ' The column now holds DateTime.ToString() text in the current
                                    ' culture's format rather than the original value.
                                    dr(fixedFieldName) = dtLocal.ToString()
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' The caller must pass a report, because the default Nothing fails at rpt.Sections.
        ''' hidePageHeaders reads the field rpt for the page number, not this parameter.
        ''' </summary>
        Private Function addPageHeaderFooterEventHandlers(Optional ByVal rpt As ActiveReport = Nothing)
            Dim secs As SectionCollection = rpt.Sections
            Dim sec As Section
            For Each sec In secs
                If sec.Type = SectionType.PageHeader Or sec.Type = SectionType.PageFooter Then
                    AddHandler sec.Format, AddressOf Me.hidePageHeaders
                End If
                ' For every export type except 2, group headers stop repeating on new pages. Type
                ' 2 keeps the designed RepeatStyle.
                If Not exportType = 2 And sec.Type = SectionType.GroupHeader Then
                    Dim gh As GroupHeader = CType(sec, GroupHeader)
                    gh.RepeatStyle = RepeatStyle.None
                End If
            Next

        End Function

        ''' <summary>
        ''' Format handler for page sections. With export type 2 both sections render as designed.
        ''' Otherwise page footers are always hidden and the page header shows only on page 1.
        ''' </summary>
        Private Function hidePageHeaders(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim section As Section = CType(sender, Section)
            If exportType = 2 Then
                Exit Function
            End If
            Select Case section.Type
                Case SectionType.PageFooter
                    section.Visible = False
                Case SectionType.PageHeader
                    If rpt.PageNumber > 1 Then
                        section.Visible = False
                    End If
            End Select
        End Function
#End Region

        Protected Overridable Sub createRpt()
            rpt = New GALTEVIO.Framework.rptTemplate
        End Sub

        Protected Function getRestrictGLCompanyWhereClause(ByVal hideFields As String, ByVal allowNullGLCompany As String, ByVal GLCompanyAccessEntity As String) As String
            'so let me try to explain this differently:
            'for the Base Bank report this parameter is added:
            'GLCompanyAccessEntity=“tBankAccount”&
            'and then appended to the WHERE for this report:
            ' If GLCompanyAccessEntity.Length > 0 it makes a query to those tables to check for valid data.  By doing this I do not need to record any values for Other Value 6 and do not have to change the metadata for these reports.
            'In theory, it controls which results are displayed for users with access restrictions due to the usage of GLCompanyKey.
            'its just a more flexible way to handle GLCompany.
            ''and GLCOmpanyAccessEntity=“tBankAccount”&Other Value 6=“1”&
            ''I did not see any other description at the moment.


            Dim whereClause As String = ""
            Dim columnName As String = ""

            ' A non-empty entity switches to the entity access path, and the hideFields and
            ' allowNullGLCompany checks below are skipped.
            If GLCompanyAccessEntity.Length > 0 Then
                If permissions.Admin Then
                    ''If user is admin return blank where clause to show admin all
                    Return ""
                Else
                    'table column name needs a Key at the end so trim off the beginning "t" and append "Key"
                    Dim len As Integer = GLCompanyAccessEntity.Length - 1
                    ' Drops the first character and appends "Key", e.g. "tBankAccount" gives
                    ' "BankAccountKey"; a bare "t" gives just "Key".
                    columnName = GLCompanyAccessEntity.Substring(1, len)
                    columnName = columnName & "Key"
                    'fix for the GLAccount table
                    If GLCompanyAccessEntity = "tCompanyDetail" Then
                        GLCompanyAccessEntity = "tCompany"
                        columnName = "GLCompanyKey"
                    End If
                    'only allow identifier characters in the column name
                    columnName = Regex.Replace(columnName, "[^A-Za-z0-9_]", "")
                    'build the where clause 
                    whereClause = " AND ( "
                    whereClause = whereClause + columnName + " IN ("
                    whereClause = whereClause + " SELECT glca.EntityKey "
                    whereClause = whereClause + " FROM tUserGLCompanyAccess uglca (nolock) "
                    whereClause = whereClause + " INNER JOIN tGLCompanyAccess glca (nolock) "
                    ' Single quotes are doubled so the entity name stays inside its SQL string
                    ' literal.
                    whereClause = whereClause + " ON uglca.GLCompanyKey = glca.GLCompanyKey AND glca.Entity = '" + GLCompanyAccessEntity.Replace("'", "''") + "' "
                    whereClause = whereClause + " WHERE uglca.UserKey = " + CStr(userKey)
                    whereClause = whereClause + " AND glca.CompanyKey = " + CStr(companyKey)
                    whereClause = whereClause + " )) "
                    Return whereClause
                End If
            Else
                'Check if the GLCompanyKey has been hidden from the selected fields and if yes then restrict GLComapny from appearing in the dropdown
                If InStr(hideFields, "GLCompanyKey") = 0 Then
                    'GLCompanyKey is not in the list of selected fields so exit because we dont need the where clause.  There will not be a place to select GLCompany
                    Return whereClause
                End If

                'Check if the GLCompanyKey has already been restricted by a view and if yes then exit because the view has the GLCompany restriction
                If InStr(restrictWhereClause, "GLCompanyKey") > 0 Then
                    Return whereClause
                End If

                'restrict GLCompanyKey
                allowNullGLCompany = UCase(allowNullGLCompany)
                ' Only "1", "YES" or "TRUE" in any letter case let rows with a NULL GLCompanyKey
                ' through; every other value excludes them.
                If allowNullGLCompany = "1" Or allowNullGLCompany = "YES" Or allowNullGLCompany = "TRUE" Then
                    whereClause = " AND (GLCompanyKey IS NULL OR GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " + CStr(userKey) + ")) "
                Else
                    whereClause = " AND (GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " + CStr(userKey) + ")) "
                End If
                Return whereClause
            End If
        End Function

        ''' <summary>
        ''' Members after EqualTo = 1 are numbered implicitly up to IsMe = 29, so inserting or
        ''' reordering a member renumbers every member after it.
        ''' </summary>
        Public Enum CONDITION_TYPE
            EqualTo = 1
            NotEqualTo
            Between
            NotBetween
            GreaterThan
            LessThan
            GreaterThanOrEqualTo
            LessThanOrEqualTo
            BeginsWith
            DoesNotBeginWith
            EndsWith
            DoesNotEndWith
            Contains
            DoesNotContain
            IsAfter
            IsBefore
            IsOnOrAfter
            IsOnOrBefore
            MonthToDate
            YearToDate
            Today
            Yesterday
            LastWeek
            Blank
            NotBlank
            AnyOf
            IsOnOrAfterToday
            IsOnOrBeforeToday
            IsMe
        End Enum

    End Class


    Friend Class viewNameComparer

        Implements IComparer

        ''' <summary>
        ''' Items are read late-bound by their "reportName" key. String.Compare is culture-sensitive
        ''' and case-sensitive, and Nothing sorts before any name.
        ''' </summary>
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Compare reportName names.
            Return (String.Compare(x("reportName"), y("reportName")))
        End Function
    End Class

    Friend Class fieldNameComparer

        Implements IComparer

        ''' <summary>
        ''' Items are read late-bound by their "name" key. String.Compare is culture-sensitive and
        ''' case-sensitive, and Nothing sorts before any name.
        ''' </summary>
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Compare field names.
            Return (String.Compare(x("name"), y("name")))
        End Function
    End Class
End Namespace

Namespace WJAPP
    Public Class PostWip

    End Class
End Namespace
