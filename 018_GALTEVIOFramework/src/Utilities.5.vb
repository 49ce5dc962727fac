' Shared helpers for a web application: finding the logo folder from settings and the request's
' server path, turning values into database parameter values or SQL literal text, checking user
' input, and small conversions for checkboxes, lists, HTML and activity tables. Settings come
' through GetAppSetting, which checks application state first, then the configuration file, and
' returns an empty string when either lookup throws. The validators share one pattern: a failed
' check calls ErrorAdd, usually only when a message was supplied, and returns False. Option Strict
' Off allows the late binding that many methods use to compare Object parameters directly with
' numbers, dates and Booleans.
Option Strict Off

Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Configuration.ConfigurationManager
Imports System.Globalization
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Partial Public Class Utilities

    ''' <summary>
    ''' Builds the full path of a logo file. When CommonFilePath or LogoFolder is set, the logo is
    ''' looked up in LogosFolder() and rootPath is not used. Otherwise the root is adjusted by
    ''' InstallLocation, a trailing platinum folder is stripped, and logos\ is appended before
    ''' reportLogo.
    ''' </summary>
    Public Function LogoPath(Optional ByVal rootPath As String = "", Optional ByVal reportLogo As String = "", Optional ByVal ctx As HttpContext = Nothing) As String

        ' GetAppSetting gives an empty string for a missing key, so Length > 0 means the key holds
        ' non-blank text; either setting skips all the server-path logic below.
        If GetAppSetting("CommonFilePath").Length > 0 OrElse GetAppSetting("LogoFolder").Length > 0 Then
            Return EndsWith(LogosFolder(), "\") & reportLogo
        End If

        ' An empty rootPath defaults to the physical folder of the current request, so this path
        ' needs a live HttpContext.
        If rootPath = "" Then rootPath = Current.Server.MapPath("")

        ' The comparison ignores case through ToUpper; only DEVELOPMENT and LATEST adjust the
        ' caller's root, and every other value, QA and blank included, replaces it with the site
        ' root from MapPath("/").
        Select Case GetAppSetting("InstallLocation").ToUpper
            Case "DEVELOPMENT"
                ' String.Replace is case-sensitive, so three spellings are replaced separately;
                ' e.g. D:\Sites\WJApp\Reports becomes D:\Sites\devuser01\Reports.
                rootPath = rootPath.Replace("\wjapp", "\devuser01").Replace("\WJAPP", "\devuser01").Replace("\WJApp", "\devuser01")
            Case "LATEST"
                ' The whole path is lowercased first so one Replace covers every casing; e.g.
                ' D:\Web\WJApp becomes d:\Latest, lowercase except the inserted segment.
                rootPath = rootPath.ToLower.Replace("\web\wjapp", "\Latest")
            Case "QA"
                rootPath = Current.Server.MapPath("/")
            Case Else
                rootPath = Current.Server.MapPath("/")
        End Select

        ' The setting is read with platinum as the fallback name.
        Dim platinumFolder As String = OverrideBlank(GetAppSetting("platinumFolder"), "platinum")

        ' Only when AppFolder is non-empty: a root ending in the platinum folder, compared without
        ' regard to case, is cut at that folder's last occurrence. E.g. C:\site\Platinum becomes
        ' C:\site\.
        If AppFolder.Length > 0 AndAlso rootPath.ToLower.EndsWith(platinumFolder.ToLower) = True Then
            rootPath = rootPath.Substring(0, rootPath.ToLower.LastIndexOf(platinumFolder.ToLower))
        End If
        ' EndsWith with a backslash is applied to the root and again to the logos folder before
        ' reportLogo is appended; an empty reportLogo returns the folder path.
        Return EndsWith(EndsWith(rootPath, "\") & "logos\", "\") & reportLogo

    End Function

    ''Returns whether the given parameter contains any special characters
    Public Function SpecialCharacters(ByVal sParam As String, Optional ByVal FieldName As String = "") As Boolean
        ' InStr returns a 1-based position or 0, and Or on these integers is bitwise, so any
        ' nonzero position makes the test True. Only the characters listed here are checked, and
        ' an empty or Nothing sParam yields False.
        If InStr(1, sParam, "@") Or InStr(1, sParam, "#") Or InStr(1, sParam, "'") Or InStr(1, sParam, """") Or
            InStr(1, sParam, "$") Or InStr(1, sParam, "%") Or InStr(1, sParam, "^") Or
            InStr(1, sParam, "&") Or InStr(1, sParam, "*") Or InStr(1, sParam, "(") Or
            InStr(1, sParam, ")") Or InStr(1, sParam, "{") Or InStr(1, sParam, "}") Or
            InStr(1, sParam, "[") Or InStr(1, sParam, "]") Or InStr(1, sParam, ";") Or InStr(1, sParam, "?") Then
            ' The message is queued only when a field name is given, so callers can use this as a
            ' silent test.
            If FieldName.Length > 0 Then ErrorAdd(FieldName & " contains special characters not allowed by the system @#'""$%^&*(){}[];?")
            Return True
        Else
            Return False
        End If
    End Function

#Region " DB Value "
    ''Returns the Equivalent Database null value if the parameter is null
    Public Function DBValue(ByVal oValue As Object) As Object
        ' Empty text also maps to DBNull, and DBNull.Value itself has empty text, so DBNull passes
        ' through unchanged.
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        Return oValue
    End Function

    ''Returns the Equivalent Database null value if the parameter is null
    Public Function DBValue(ByVal oValue As Object, ByVal AltNullVal As Long) As Object
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        ' Late-bound comparison: a numeric value equal to AltNullVal is treated as no value, e.g.
        ' 0 with AltNullVal 0 becomes DBNull.
        If oValue = AltNullVal Then Return DBNull.Value
        Return oValue
    End Function

    ''Returns the Equivalent Database null value if the parameter is null
    Public Function DBValue(ByVal oValue As Long, ByVal NullEquivalent As Long) As Object
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        ' For a Long this comparison decides the result: DBValue(-1, -1) gives DBNull and
        ' DBValue(5, -1) gives the boxed 5.
        If oValue = NullEquivalent Then Return DBNull.Value
        Return oValue
    End Function

    ''Returns the Equivalent Database null value if the parameter is not a valid Date
    Public Function DBDateValue(ByVal oValue As Object, Optional ByVal ShortDate As Boolean = False) As Object
        ' IsDate accepts Date values and text the current culture can read as a date; anything
        ' else, Nothing included, maps to DBNull.
        If Not IsDate(oValue) Then Return DBNull.Value
        ' Dates outside smallDateTimeMin..smallDateTimeMax also become DBNull.
        If oValue < smallDateTimeMin Or oValue > smallDateTimeMax Then Return DBNull.Value
        ' With ShortDate the result is culture-formatted short date text rather than a Date, so
        ' the time part is dropped.
        If ShortDate Then Return CDate(oValue).ToShortDateString
        Return oValue
    End Function

    ''Returns the Equivalent Database boolean Value of the parameter
    Public Function DBBoolValue(ByVal value As Object) As Short
        If IsNothing(value) Then Return 0
        If Len(value.ToString) = 0 Then Return 0
        ' Non-numeric text such as yes yields 0; Boolean and TriState values count as numeric and
        ' continue below.
        If IsNumeric(value) = False Then Return 0
        ' Booleans and TriState values give 1 when they equal True. Other numbers go through
        ' OverrideNull and are narrowed to Short on return, so the result is not limited to 0 and
        ' 1.
        If TypeOf value Is Boolean Or TypeOf value Is TriState Then
            If value = True Then Return 1 Else Return 0
        Else
            Return OverrideNull(value, 0)
        End If
    End Function

    'Returns the Sql string representation of the parameter
    Public Function SQLValue(ByVal oValue As Object, ByVal NullEquivalent As Long) As String
        ' Produces SQL literal text rather than a parameter: NULL for Nothing, empty text or a
        ' number equal to NullEquivalent, bare text for other numbers, and DBSafe text in single
        ' quotes otherwise. E.g. (0, 0) gives NULL and (12, 0) gives 12.
        If IsNothing(oValue) Then Return "NULL"
        If Len(oValue.ToString) = 0 Then Return "NULL"
        ' Only a numeric value is compared with the Long; other text is quoted below.
        If IsNumeric(oValue) AndAlso oValue = NullEquivalent Then Return "NULL"
        ' Numeric text is emitted unquoted as it stands, so 007 stays 007.
        If IsNumeric(oValue) Then Return oValue.ToString
        Return "'" & DBSafe(oValue.ToString) & "'"
    End Function

    ''' <summary>
    ''' Maps a value to a SQL bit literal. Only true or yes, in any casing, give 1. Everything else
    ''' gives 0, including Nothing, empty text and the number 1, whose text is 1.
    ''' </summary>
    Public Function SQLValueB(ByVal oValue As Object) As String
        If IsNothing(oValue) Then Return "0"
        If Len(oValue.ToString) = 0 Then Return "0"
        If oValue.ToString.ToLower = "true" Then Return "1"
        If oValue.ToString.ToLower = "false" Then Return "0"
        If oValue.ToString.ToLower = "yes" Then Return "1"
        If oValue.ToString.ToLower = "no" Then Return "0"
        Return "0"
    End Function

    ''' <summary>
    ''' forceToString controls both the empty case and quoting. Without it, Nothing or empty gives
    ''' NULL and numbers stay bare. With it, Nothing or empty gives '' and a number is quoted after
    ''' DBSafe. E.g. SQLValue(42) gives 42.
    ''' </summary>
    Public Function SQLValue(ByVal oValue As Object, Optional ByVal forceToString As Boolean = False) As String
        If IsNothing(oValue) Then
            If forceToString Then Return "''"
            Return "NULL"
        End If
        If Len(oValue.ToString) = 0 Then
            If forceToString Then Return "''"
            Return "NULL"
        End If
        If IsNumeric(oValue) And forceToString = False Then Return oValue.ToString
        oValue = DBSafe(oValue.ToString)
        Return "'" & oValue & "'"
    End Function

    ''' <summary>
    ''' Doubles single quotes itself instead of calling DBSafe, and quotes by default:
    ''' SQLValueSafe(42) gives '42' and O'Brien gives 'O''Brien'. Only bForceToString False leaves
    ''' numbers bare, and empty input always gives NULL.
    ''' </summary>
    Public Function SQLValueSafe(ByVal oValue As Object, Optional ByVal bForceToString As Boolean = True) As String
        If IsNothing(oValue) Then Return "NULL"

        If Len(oValue.ToString) = 0 Then Return "NULL"

        If IsNumeric(oValue) And bForceToString = False Then Return oValue.ToString

        Dim theValue As String = oValue.ToString
        theValue = Replace(theValue, "'", "''")
        Return "'" & theValue & "'"
    End Function

    ''' <summary>
    ''' Trims before testing, so whitespace-only text counts as absent; DBValue would pass the same
    ''' text through.
    ''' </summary>
    Public Function ValueExists(ByVal sValue As Object) As Boolean
        If IsNothing(sValue) Then Return False
        If System.DBNull.Value.Equals(sValue) Then Return False
        If Len(sValue.ToString.Trim) = 0 Then Return False
        Return True
    End Function

#End Region

#Region " Data Validation "
    ''Checks if a value is not null or empty
    Public Function Required(ByVal sValue As Object, ByVal sErrorText As String) As Boolean
        ' Each failing case queues sErrorText even when it is empty. Whitespace-only text passes,
        ' unlike ValueExists.
        If sValue Is Nothing Then ErrorAdd(sErrorText) : Return False
        If IsDBNull(sValue) Then ErrorAdd(sErrorText) : Return False
        If Len(CStr(sValue)) = 0 Then ErrorAdd(sErrorText) : Return False
        Return True
    End Function

    ''Checks that a value does not exceed the given length
    Public Function ValidLength(ByVal sValue As String, ByVal Length As Long, Optional ByVal sErrorText As String = "") As Boolean
        ' Len of Nothing is 0, so a missing string always passes.
        If Len(sValue) > Length Then
            If sErrorText.Length > 0 Then ErrorAdd(sErrorText)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns False only for Nothing; a failed email, number or date check is reported through the
    ''' message that validator queues. A ValidType not listed here runs no check.
    ''' </summary>
    Public Function ValidateType(ByVal ValidType As ValidTypes, ByVal sValue As Object, ByVal sErrorText As String) As Boolean
        If sValue Is Nothing Then ErrorAdd(sErrorText) : Return False
        Select Case ValidType
            Case ValidTypes.Email
                ValidateEMail(CStr(sValue), sErrorText)
            Case ValidTypes.Number
                ValidateNumber(sValue, sErrorText)
            Case ValidTypes.DateValue
                ValidateDate(sValue, sErrorText)
        End Select
        Return True
    End Function

    ''Checks the passed string if it is a valid EMail address
    Public Function ValidateEMail(ByVal Email As String, Optional ByVal sError As String = "") As Boolean
        If OverrideBlank(Email).Length < 5 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If Email.IndexOf(".") = -1 Or Email.IndexOf("@") = -1 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If Email.LastIndexOf(".") < Email.LastIndexOf("@") Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        Return True
    End Function

    Public Function ValidateMultipleEMail(ByVal Emails As String, Optional ByVal sError As String = "") As Boolean
        Emails = Replace(Emails, ",", ";")
        Dim AddrList() As String = Emails.Split(";")
        Dim occ As Short
        For occ = 0 To AddrList.Length - 1
            If AddrList(occ).Length > 0 Then If ValidateEMail(Trim(AddrList(occ))) = False Then ErrorAdd(sError) : Return False
        Next
        Return True
    End Function

    ''Checks the passed string if it is a valid date
    Public Function ValidateDate(ByRef oDate As String, Optional ByVal sError As String = "") As Boolean
        Dim dtValue As Date
        If oDate Is Nothing Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        ' A blank date counts as valid, so Required is needed when a date is mandatory.
        If oDate.ToString.Length = 0 Then Return True
        ' Text the current culture cannot read is tried against day-first formats with slash, dot
        ' or dash separators, and against yyyy/MM/dd, under the invariant culture; e.g. 31.12.2020
        ' can succeed here. This path returns before the range check and leaves oDate as given.
        If Not IsDate(oDate) Then
            Dim Formats() As String =
                {
            "d/M/yyyy", "d/MM/yyyy", "dd/M/yyyy", "dd/MM/yyyy",
            "d.M.yyyy", "d.MM.yyyy", "dd.M.yyyy", "dd.MM.yyyy",
            "d-M-yyyy", "d-MM-yyyy", "dd-M-yyyy", "dd-MM-yyyy",
            "yyyy/MM/dd"
                 }
            Dim bValid As Boolean = Date.TryParseExact(oDate, Formats,
                              System.Globalization.CultureInfo.InvariantCulture,
                              System.Globalization.DateTimeStyles.None, Nothing)

            If bValid = True Then
                Return True
            Else
                If sError.Length > 0 Then ErrorAdd(sError)
                Return False
            End If
        Else
            Try
                dtValue = CDate(oDate)
                If IsNothing(dtValue) Then
                    If sError.Length > 0 Then ErrorAdd(sError)
                    Return False
                End If
                ' A date that parsed still fails outside these two bounds, so only in-range dates
                ' are written back to oDate.
                If dtValue < ParseStringToDate("1/1/1760", 1033) Or dtValue > ParseStringToDate("6/6/2079", 1033) Then
                    If sError.Length > 0 Then ErrorAdd(sError)
                    Return False
                End If
            Catch
                If sError.Length > 0 Then ErrorAdd(sError)
                Return False
            End Try
        End If

        ' Reached only from the IsDate path, where dtValue holds the parsed date.
        oDate = dtValue.ToShortDateString
        Return True
    End Function

    Public Function ValidateNumber(ByVal oNumber As Object, Optional ByVal sError As String = "") As Boolean
        If oNumber Is Nothing Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If oNumber.ToString.Length = 0 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        ' Text equal to NaN, in any casing, is rejected whatever IsNumeric reports; e.g. 12.5
        ' passes while abc fails.
        If IsNumeric(oNumber) = False Or oNumber.ToString.ToUpper = "NAN" Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        Return True
    End Function

    Public Function validateHexColor(ByVal sColor As String) As Boolean
        ' Empty or Nothing counts as valid. Otherwise the whole string must be # followed by
        ' exactly three or six hex digits, so #fff and #A1B2C3 pass while fff and #abcd fail.
        If Len(sColor) = 0 Then Return True
        Dim pattern = "^#([0-9A-Fa-f]{6}|[0-9A-Fa-f]{3})$"
        If Regex.IsMatch(sColor, pattern) = True Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " Application Variables "


    Public Function GetConnectionString() As String

        ' The Encrypt setting is read with False as its fallback and converted under late binding;
        ' when it is true, the stored ConnectionString is passed through Decrypt before it is
        ' returned.
        If OverrideBlank(GetAppSetting("Encrypt"), False, "") Then
            Return Decrypt(GetAppSetting("ConnectionString"), True, False)
        Else
            Return GetAppSetting("ConnectionString")
        End If

    End Function

    Public Function GetAppSetting(sKey As String) As String

        Try
            ' Application state takes precedence, so a value stored there at runtime overrides the
            ' configuration file for the same key.
            If Current.Application(sKey) Is Nothing Then
                Dim oAppSettings As New System.Configuration.AppSettingsReader()
                Dim sSetting As String
                Try
                    ' AppSettingsReader throws for a missing key; that is caught and returned as
                    ' an empty string. The outer Try also gives empty text when no HttpContext is
                    ' current.
                    sSetting = CStr(oAppSettings.GetValue(sKey, GetType(System.String)))
                Catch
                    Return ""
                End Try
                Return sSetting
            Else
                Return CStr(Current.Application(sKey))
            End If
        Catch
            Return ""
        End Try

    End Function

#End Region

#Region " Function "

    Public Function CheckBoxDBVal(chkBox As Object) As Integer
        ' Tests presence only: any non-Nothing object gives 1 whatever its value, including an
        ' empty string or off.
        If IsNothing(chkBox) Then Return 0
        Return 1
    End Function

    Public Function CheckBoxBoolVal(chkBox As Object) As Boolean
        ' Same presence test, returned as a Boolean.
        If IsNothing(chkBox) Then Return False
        Return True
    End Function

    Public Function DBBool(Val As Object) As Boolean
        If Val Is Nothing Then Return False
        If IsDBNull(Val) Then Return False
        If IsNumeric(Val) = False Then Return False
        ' Numeric text is compared by value under late binding, so 0 gives False while 2, -1 and
        ' 0.5 give True.
        If Val = 0 Then Return False
        Return True
    End Function

    ''Given a string, returns its checked or empty string by comparing it with the CompareValue
    Public Function SetChecked(ByVal val As String, Optional ByVal CompareValue As String = "1") As String
        If val Is Nothing Then Return ""
        ' Only val is trimmed, and the comparison is case-sensitive, so " 1 " matches the default
        ' while YES does not match yes.
        If val.Trim = CompareValue Then Return "Checked" Else Return ""
    End Function

    Public Function ListValue(ByVal oList As Hashtable, ByVal sKey As String) As String
        ' Indexing a Hashtable or SortedList with a missing key returns Nothing rather than
        ' throwing, so missing keys and stored Nothing both give an empty string.
        If oList Is Nothing Then Return ""
        If oList(sKey) Is Nothing Then Return ""
        Return CStr(oList(sKey))
    End Function

    Public Function ListValue(ByVal oList As SortedList, ByVal sKey As String) As String
        If oList Is Nothing Then Return ""
        If oList(sKey) Is Nothing Then Return ""
        Return CStr(oList(sKey))
    End Function

    Public Function GetFlashVersion() As String
        ' Builds a version string from the local clock. DEVELOPMENT installs add hour, minute and
        ' second, so the value changes each second; other installs change it daily. Parts are not
        ' zero-padded: month 1, day 5 appends 15 after the year.
        Dim sInstallLocation As String = GetAppSetting("InstallLocation")
        Dim dtNow As Date = Now
        Select Case UCase(sInstallLocation)
            Case "DEVELOPMENT"
                Return Format(CStr(DatePart(DateInterval.Year, dtNow)) & CStr(DatePart(DateInterval.Month, dtNow)) & CStr(DatePart(DateInterval.Day, dtNow)) & CStr(DatePart(DateInterval.Hour, dtNow)) & CStr(DatePart(DateInterval.Minute, dtNow)) & CStr(DatePart(DateInterval.Second, dtNow)), "")
            Case Else
        End Select
        Return Format(CStr(DatePart(DateInterval.Year, dtNow)) & CStr(DatePart(DateInterval.Month, dtNow)) & CStr(DatePart(DateInterval.Day, dtNow)), "")
    End Function

    Public Function MapPath(ByVal path As String) As String
        ' Needs an active HttpContext.
        Dim server As HttpServerUtility = HttpContext.Current.Server
        Return server.MapPath(path)
    End Function

    ''' <summary>
    ''' Converts font SIZE attributes into inline point-size styles, matching only uppercase SIZE=
    ''' with a double-quoted value from this set. E.g. SIZE="12" becomes STYLE="font-size:12pt",
    ''' while size="12" or SIZE="13" is left alone. The &amp;apos; entity is also turned back into
    ''' an apostrophe.
    ''' </summary>
    Public Function FormatHTML(ByVal textIn As String) As String
        textIn = textIn.Replace("SIZE=""8""", "STYLE=""font-size:8pt""")
        textIn = textIn.Replace("SIZE=""9""", "STYLE=""font-size:9pt""")
        textIn = textIn.Replace("SIZE=""10""", "STYLE=""font-size:10pt""")
        textIn = textIn.Replace("SIZE=""11""", "STYLE=""font-size:11pt""")
        textIn = textIn.Replace("SIZE=""12""", "STYLE=""font-size:12pt""")
        textIn = textIn.Replace("SIZE=""14""", "STYLE=""font-size:14pt""")
        textIn = textIn.Replace("SIZE=""16""", "STYLE=""font-size:16pt""")
        textIn = textIn.Replace("SIZE=""18""", "STYLE=""font-size:18pt""")
        textIn = textIn.Replace("SIZE=""20""", "STYLE=""font-size:20pt""")
        textIn = textIn.Replace("SIZE=""22""", "STYLE=""font-size:22pt""")
        textIn = textIn.Replace("SIZE=""24""", "STYLE=""font-size:24pt""")
        textIn = textIn.Replace("SIZE=""26""", "STYLE=""font-size:26pt""")
        textIn = textIn.Replace("SIZE=""28""", "STYLE=""font-size:28pt""")
        textIn = textIn.Replace("SIZE=""36""", "STYLE=""font-size:36pt""")
        textIn = textIn.Replace("SIZE=""48""", "STYLE=""font-size:48pt""")
        textIn = textIn.Replace("SIZE=""72""", "STYLE=""font-size:72pt""")
        textIn = textIn.Replace("&apos;", "'")
        Return textIn
    End Function

    Public Function getVersion() As String
        Return ""
    End Function

    Public Function GetServerAdminPage(sServerAddress As String) As String
        Dim str As String = sServerAddress
        Return (str)
    End Function

    Public Function quickArrayList(list As String, Optional delimiter As Char = "|"c) As ArrayList

        ' util proc for making arraylists out of item lists
        Dim ListArray() As String = list.Split(delimiter)
        Dim arr As New ArrayList
        For Each item As String In ListArray
            arr.Add(item)
        Next
        Return arr

    End Function

    ''' <summary>
    ''' Joins the arrays in argument order and skips Nothing entries. The result is an Object array
    ''' whatever the source element type, and it is empty when no arrays are given.
    ''' </summary>
    Public Function concatArrays(ParamArray arr() As Array) As Array

        Dim ls As New ArrayList

        For Each a As Array In arr
            If Not a Is Nothing Then
                ls.AddRange(a)
            End If
        Next
        Return ls.ToArray()

    End Function

    ''' <summary>
    ''' Rewrites the comment column in place for rows with one of four diary or activity actions,
    ''' replacing a leading diary or activity phrase with conversation wording. The caller's table
    ''' is changed directly, and rows are written only when the comment column exists.
    ''' </summary>
    Public Sub ActivityToConversation(ByRef dt As DataTable, Optional ByVal commentField As String = "EntitySubject")

        Dim strAction As String
        Dim strComment As String

        Const str1 As String = "Diary Reply was added to diary note"
        Const str2 As String = "Activity Reply was added to Activity:"
        Const str3 As String = "Diary Note"
        Const str4 As String = "Activity:"

        Const rep1 As String = "Conversation Reply was added to conversation"
        Const rep2 As String = "Conversation Reply was added to conversation"
        Const rep3 As String = "Conversation"
        Const rep4 As String = "Conversation"

        For Each oRow As DataRow In dt.Rows
            strAction = OverrideNull(oRow("Action"), "")
            If oRow.Table.Columns.Contains(commentField) Then
                strComment = OverrideNull(oRow(commentField), "")
            Else
                strComment = ""
            End If

            ' The four tests run in turn on the already rewritten text, and Replace swaps every
            ' occurrence, not just the prefix. E.g. "Diary Note 12" becomes "Conversation 12", and
            ' "Diary Reply was added to diary note 7" becomes "Conversation Reply was added to
            ' conversation 7".
            If strAction = "Diary Added" Or strAction = "Activity Added" Or strAction = "Diary Reply Added" Or strAction = "Activity Reply Added" Then
                ' The length guard keeps Substring from throwing on comments shorter than the
                ' phrase.
                If Len(strComment) >= Len(str1) Then If strComment.Substring(0, Len(str1)) = str1 Then strComment = Replace(strComment, str1, rep1)
                If Len(strComment) >= Len(str2) Then If strComment.Substring(0, Len(str2)) = str2 Then strComment = Replace(strComment, str2, rep2)
                If Len(strComment) >= Len(str3) Then If strComment.Substring(0, Len(str3)) = str3 Then strComment = Replace(strComment, str3, rep3)
                If Len(strComment) >= Len(str4) Then If strComment.Substring(0, Len(str4)) = str4 Then strComment = Replace(strComment, str4, rep4)
                If oRow.Table.Columns.Contains(commentField) Then oRow(commentField) = strComment
            End If
        Next

    End Sub

    Public Function IsValueDBNull(oValue As Object) As Boolean
        Return IsDBNull(oValue)
    End Function

    ''' <summary>
    ''' DBNull is handled here before OverrideBlank, so each overload returns its fallback for a
    ''' DBNull read from a data row; other values, Nothing included, are passed to OverrideBlank.
    ''' </summary>
    Public Overloads Function OverrideNull(oValue As Object) As String
        If IsDBNull(oValue) Then Return ""
        Return OverrideBlank(oValue)
    End Function

    Public Overloads Function OverrideNull(oValue As Object, oOverride As String) As String
        If IsDBNull(oValue) Then Return oOverride
        Return OverrideBlank(oValue, oOverride)
    End Function

    ''' <summary>
    ''' RoundTo, default 2, is passed on to OverrideBlank along with an empty third argument.
    ''' </summary>
    Public Overloads Function OverrideNull(oValue As Object, oOverride As Double, Optional RoundTo As Short = 2) As Double
        If IsDBNull(oValue) Then Return oOverride
        Return OverrideBlank(oValue, oOverride, "", RoundTo)
    End Function

#End Region

End Class
