#If Not Framework = "1.01" Then
Imports System.Web
#End If
Imports System.Text

''' <summary>
''' Instances keep state between calls: the error list, the parse culture, the view being rolled up
''' and the parsed table. Errors accumulate until ErrorClearAll, and one instance shared by
''' concurrent requests would mix this state.
''' </summary>
Public Class Utilities
    Private moDVRollup As DataView
    Private moDVChild As DataView
    Private arrErrors As New ArrayList
    Private moDataView As DataView
    Private Data As DataTable
    Private ci As System.Globalization.CultureInfo

    Public Function ParseStringToDate(ByVal sDate As String, Optional ByVal CultureIndex As Short = -1) As Date
        Dim dtTemp As Date

        If IsNothing(sDate) Then Return Nothing
        If sDate.Length = 0 Then Return Nothing
        ' The culture is created once per instance, from the first call's CultureIndex or 1033
        ' when none is given. Later calls reuse it and ignore their own CultureIndex.
        If ci Is Nothing Then
            If CultureIndex = -1 Then CultureIndex = 1033
            ci = New System.Globalization.CultureInfo(CultureIndex)
        End If

        Try
            dtTemp = Date.Parse(sDate, ci, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
        Catch ex As Exception
            ' A parse failure and an empty input both return Nothing, which for a Date is
            ' Date.MinValue; that is the only sign of failure.
            Return Nothing
        End Try

        Return dtTemp

    End Function
    Public Enum DateDirection
        Newest = 1
        Oldest = 2
    End Enum
    Public Enum ValidTypes
        Email = 1
        Number = 2
        DateValue = 3
    End Enum
    Public Enum Range
        ThisYear = 1
        ThisMonth = 2
        ThisWeek = 3
        Today = 4
        LastYear = 5
        LastMonth = 6
        LastWeek = 7
        YearToDate = 8
        MonthToDate = 9
    End Enum
    Public Function ShortDate(ByVal sVal As Object, _
            Optional ByVal FormatString As String = "MM/dd/yy") As String
        If IsNothing(sVal) Then Return ""
        If IsDBNull(sVal) Then Return ""
        ' In a .NET custom format "/" stands for the current culture's date separator, so the
        ' output is not always slash-separated. IsDate also reads text under the current culture.
        If IsDate(sVal) Then Return Format(CDate(sVal), FormatString)
        Return ""
    End Function
    ''' <summary>
    ''' Used to create a string that can be inserted into an HTML table
    '''   If you insert a XML string in an HTML table it will displaly 
    '''   correctly
    ''' </summary>
    ''' <param name="val"></param><returns></returns>
    ''' <remarks></remarks>
    Public Function ToHTML(ByVal val As Object) As String
        ' Only CR LF pairs become <br>; a lone LF is left as it is, and the text is not
        ' HTML-encoded.
        Return Replace(OverrideBlank(val), vbCrLf, "<br>")
    End Function


    ''' <summary>
    ''' Add an error to the ErrorText
    ''' </summary>
    ''' <param name="sError"></param><remarks></remarks>
    Public Sub ErrorAdd(ByVal sError As String)
        arrErrors.Add(sError)
    End Sub
    ''' <summary>
    ''' Return the number of errors in the arrError Array
    ''' </summary>
    ''' <value></value><returns></returns><remarks></remarks>
    Public ReadOnly Property ErrorCount()
        Get
            Return arrErrors.Count
        End Get
    End Property
    Public Function ErrorClearAll()
        arrErrors.Clear()
    End Function
    ''' <summary>
    ''' Return the Errors that have been put into the arrError Array
    ''' </summary>
    ''' <returns></returns><remarks></remarks>
    Public Function ErrorGetHTML(Optional ByVal bNormalString As Boolean = False) As String
        Dim sError As String
        Dim sErrors As String

        ' With no errors recorded the result is Nothing, not "". Error texts are joined without
        ' encoding, each followed by <br> or, when bNormalString is True, by CR LF.
        For Each sError In arrErrors
            If bNormalString Then
                sErrors = sErrors + sError + vbCrLf
            Else
                sErrors = sErrors + sError + "<br>"
            End If
        Next
        Return sErrors
    End Function
    ''' <summary>
    ''' Will set the start and end dates to the correct days passed
    '''   on the current date.
    ''' </summary>
    ''' <param name="Range"></param>
    ''' <param name="StartDate"></param>
    ''' <param name="EndDate"></param><remarks></remarks>
    Public Sub DateRange(ByVal Range As Range, _
            ByRef StartDate As Date, _
            ByRef EndDate As Date)

        Select Case Range
            Case Utilities.Range.ThisYear
                ' Year and month ranges end on their last day: the first day of the next period
                ' minus one day, so ThisYear ends on 31 December.
                StartDate = CDate("1/1/" & Now.Year.ToString)
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)
            Case Utilities.Range.ThisMonth
                ' These strings are built month first and read by CDate under the current culture,
                ' so this case needs a month/day culture to start on the 1st of the month.
                StartDate = CDate(Now.Month & "/1/" & Now.Year)
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)
            Case Utilities.Range.ThisWeek
                ' Weekday counts Sunday as 1, so going back Weekday - 1 days lands on this week's
                ' Sunday; on a Wednesday (4) the start is three days back. The end is seven days
                ' later, the following Sunday, whereas the year and month cases stop on their last
                ' day.
                StartDate = Today.AddDays(-1 * Weekday(Today) + 1)
                EndDate = StartDate.AddDays(7)
            Case Utilities.Range.Today
                StartDate = Today
                EndDate = Today
            Case Utilities.Range.LastYear
                StartDate = CDate("1/1/" & Now.Year - 1)
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)
            Case Utilities.Range.LastMonth
                ' January needs its own case, because Now.Month - 1 would be 0.
                If Now.Month = 1 Then
                    StartDate = CDate("12/1/" & Now.Year - 1)
                Else
                    StartDate = CDate(Now.Month - 1 & "/1/" & Now.Year)
                End If
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)
            Case Utilities.Range.LastWeek
                ' Going back Weekday + 6 days gives the Sunday of the previous week; on a
                ' Wednesday (4) that is ten days back. The end is this week's Sunday.
                StartDate = Today.AddDays(-1 * Weekday(Today) - 6)
                EndDate = StartDate.AddDays(7)
            Case Utilities.Range.YearToDate
                StartDate = CDate("1/1/" & Now.Year.ToString)
                EndDate = Today
            Case Utilities.Range.MonthToDate
                StartDate = CDate(Now.Month & "/1/" & Now.Year)
                EndDate = Today
        End Select


    End Sub
    ''' <summary>
    ''' Will set the start and end dates correctly to be
    '''   inserted into SQL statements.
    ''' </summary>
    ''' <param name="Range"></param>
    ''' <param name="sStartDate"></param>
    ''' <param name="sEndDate"></param><remarks></remarks>
    Public Sub DateRange(ByVal Range As Range, _
            ByRef sStartDate As String, _
            ByRef sEndDate As String)
        Dim StartDate As Date
        Dim EndDate As Date

        DateRange(Range, StartDate, EndDate)
        ' ToShortDateString follows the current culture, so the day and month order of the text
        ' does too.
        sStartDate = StartDate.ToShortDateString
        sEndDate = EndDate.ToShortDateString

    End Sub
#If Not Framework = "1.01" Then
    ''' <summary>
    ''' Will return a string from a byte array, which is
    '''   obtained from a varbinary field.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="MultiLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ByteString(ByVal Value() As Byte, _
            Optional ByVal MultiLine As Boolean = False) As String
        If MultiLine Then
            Dim mstream As New IO.MemoryStream(Value)
            Dim sr As New IO.StreamReader(mstream)
            Dim sb As New StringBuilder
            Dim sLine As String = ""

            ' The last ReadLine returns Nothing, and that pass still appends a CR LF. The result
            ' therefore ends with one more line break than the text had lines: the bytes for "a",
            ' LF, "b" give "a" CR LF "b" CR LF CR LF. Every kind of line ending comes out as CR
            ' LF.
            Do
                sLine = sr.ReadLine
                sb.Append(sLine & vbCrLf)
            Loop Until sLine Is Nothing

            sr.Close()
            Return sb.ToString
        Else

            Dim e As New System.Text.UTF8Encoding
            Return e.GetString(Value)
        End If
    End Function
#End If
    ''' <summary>
    ''' Will return a byte array from a string, and can be
    '''   used to insert the value into a varbinary(max) field.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ByteString(ByVal Value As String) As Byte()
        Dim e As New System.Text.UTF8Encoding
        Return e.GetBytes(Value)
    End Function
#If Not Framework = "1.01" Then
    ''' <summary>
    ''' appens text to a base string, and the result is returned
    '''   Example usage; Appending text to a e-mail string
    ''' </summary>
    ''' <param name="BaseString"></param>
    ''' <param name="Prefix"></param>
    ''' <param name="Line"></param>
    ''' <param name="LinePrefix"></param>
    ''' <param name="LineEnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AppendText(ByVal BaseString As String, _
            ByVal Prefix As String, _
            ByVal Line As String, _
            Optional ByVal LinePrefix As String = "<br>", _
            Optional ByVal LineEnd As String = "")
        ' Once BaseString holds text, an empty Line adds nothing, not even Prefix or LineEnd.
        ' While BaseString is empty, Prefix and LineEnd are used even if Line is empty. Example:
        ' ("", "To: ", "x") gives "To: x", then ("To: x", "Cc: ", "y") gives "To: x<br>Cc: y".
        If Len(BaseString) > 0 Then
            If Len(Line) > 0 Then BaseString = BaseString & LinePrefix & Prefix & Line & LineEnd
        Else
            BaseString = Prefix & Line & LineEnd
        End If
        Return BaseString
    End Function
    ''' <summary>
    ''' Will properly convert a string into a Guid object.
    '''   It was designed to convert a string that is loaded
    '''   from a SQL object.
    ''' </summary>
    ''' <param name="sGUID"></param>
    ''' <returns>Returned as a Global.System.System.GUID object, or blank - if the string was empty</returns>
    ''' <remarks></remarks>
    Public Function cGUID(ByVal sGUID As String) As System.Guid
        Try
            ' A Nothing or malformed string yields the default Guid (Nothing) instead of an error.
            cGUID = New Global.System.Guid(sGUID)
        Catch
            cGUID = Nothing
        End Try
    End Function
    ''' <summary>
    ''' will convert a Guid object into a string
    '''   The Guid string will always be returned in uppercase
    '''   It was designed to insert into SQL
    ''' </summary>
    ''' <param name="gGUID"></param>
    ''' <returns>Returns the Guid to a string in uppercase</returns>
    ''' <remarks></remarks>
    Public Function cGUID(ByVal gGUID As System.Guid) As String
        ' Guid.ToString gives the 36-character hyphenated form, raised to upper case here.
        Return gGUID.ToString.ToUpper
    End Function
    ''' <summary>
    ''' Will convert a Guid string to uppercase.
    '''   It was designed to convert a string that is loaded
    '''   from a SQL object
    ''' </summary>
    ''' <param name="gGUID"></param>
    ''' <returns>Returns a Guid object as a string (a object), in uppercase</returns>
    ''' <remarks></remarks>
    Public Function cGUID(ByVal gGUID As Object) As String

        ' A String argument selects the String overload, which returns a Guid. This overload is
        ' reached by arguments typed as Object, such as a DataRow field. DBNull gives "" because
        ' its ToString is empty.
        If gGUID Is Nothing Then Return ""
        Return gGUID.ToString.ToUpper
    End Function
    ''' <summary>
    ''' Returns a unique Guid as a string
    ''' </summary>
    ''' <remarks></remarks>
    Public Function UniqueName(Optional ByVal sPrefix As String = "")
        Dim sKey As String

        ' The Guid part is the lower-case, hyphenated 36-character form, placed after sPrefix.
        sKey = sPrefix & System.Guid.NewGuid.ToString
        Return sKey
    End Function
    ''' <summary>
    ''' Returns True or False
    ''' </summary>
    ''' <param name="sFilePath"></param>
    ''' <returns></returns><remarks></remarks>
    Public Function FileExists(ByVal sFilePath As String) As Boolean
        Return (New System.IO.FileInfo(sFilePath).Exists)
    End Function
#End If

    ''' <summary>
    ''' Checks the passed string, and adds an end string, if
    '''   the string does not end with the passed end string.
    ''' </summary>
    ''' <param name="sString"></param>
    ''' <param name="EndingString"></param>
    ''' <returns>Adds the End String, if passed string does not have it, to the string</returns>
    ''' <remarks></remarks>
    Public Function EndsWith(ByVal sString As String, _
            Optional ByVal EndingString As String = "\") As String

        If IsNothing(sString) Then Return ""
        If sString.EndsWith(EndingString) Then Return sString
        Return sString & EndingString

    End Function
    ''' <summary>
    ''' Returns only the file Name portion of the path sent in
    ''' Full Name would be something like: c:\test\sData.mdb
    '''   Name = sData.mdb
    ''' </summary>
    ''' <param name="FullName"></param>
    ''' <returns>Returns the Name portion of the full name of a file</returns>
    ''' <remarks></remarks>
    Public Function FileName(ByVal FullName As String) As String
        Dim intExt As Integer

        intExt = FullName.LastIndexOf("\")
        If intExt = -1 Then Return FullName
        ' LastIndexOf is 0-based and Mid is 1-based, hence + 2 to start after the backslash. In
        ' c:\test\sData.mdb the last backslash is at 7, and Mid from 9 gives sData.mdb. Only \ is
        ' a separator, so a path with / only comes back whole.
        Return Mid(FullName, intExt + 2)

    End Function
    ''' <summary>
    ''' Return the type of file Extension that is passed.
    '''   Returned string will have no *'s in front, and no .'s
    ''' </summary>
    ''' <param name="FullName"></param>
    ''' <returns>Returns just the Extension portion of a file name</returns>
    ''' <remarks></remarks>
    Public Function FileExtension(ByVal FullName) As String
        Dim intExt As Integer

        If FullName Is Nothing Then Return ""
        If IsDBNull(FullName) Then Return ""
        If Len(FullName) = 0 Then Return ""

        ' The last dot anywhere counts, even one in a folder name: archive.tar.gz gives gz, and
        ' c:\a.b\file gives b\file. FullName is untyped, so this call is late-bound.
        intExt = FullName.LastIndexOf(".")
        If intExt = -1 Then Return ""
        Return Mid(CStr(FullName), intExt + 2)
    End Function
    ''' <summary>
    ''' Returns true if the passed string contains any special
    '''   characters
    ''' </summary>
    ''' <param name="sParam"></param>
    ''' <returns>True if special characters, otherwise false</returns>
    ''' <remarks></remarks>
    Public Function SpecialCharacters(ByVal sParam As String) As Boolean
        ' InStr gives the 1-based position or 0, and Or combines the positions bitwise. The result
        ' is non-zero, and so True, exactly when at least one listed character is present. A
        ' Nothing string gives 0 everywhere and returns False.
        If InStr(1, sParam, "@") Or _
            InStr(1, sParam, "#") Or _
            InStr(1, sParam, "'") Or _
            InStr(1, sParam, "$") Or _
            InStr(1, sParam, "%") Or _
            InStr(1, sParam, "^") Or _
            InStr(1, sParam, "&") Or _
            InStr(1, sParam, "*") Or _
            InStr(1, sParam, "(") Or _
            InStr(1, sParam, ")") Or _
            InStr(1, sParam, "{") Or _
            InStr(1, sParam, "}") Or _
            InStr(1, sParam, "[") Or _
            InStr(1, sParam, "]") Or _
            InStr(1, sParam, ";") Or _
            InStr(1, sParam, "?") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Used to ensure that an apostrophe is replaced with 2 apostrophes
    '''   And also removes characters that have a specific meaning in SQL
    ''' </summary>
    ''' <param name="sParam"></param>
    ''' <returns>Returns a string that is properly formatted to include into a SQL statement</returns>
    ''' <remarks></remarks>
    Public Function DBSafe(ByVal sParam As String) As String
        ' sParam must not be Nothing. The apostrophe is doubled (O'Neil becomes O''Neil), and the
        ' other listed characters are removed outright. '@' is flagged by SpecialCharacters but
        ' left in place here.
        If sParam.Length > 0 Then
            sParam = Replace(sParam, "'", "''")
            sParam = Replace(sParam, "#", "")
            sParam = Replace(sParam, "$", "")
            sParam = Replace(sParam, "%", "")
            sParam = Replace(sParam, "^", "")
            sParam = Replace(sParam, "&", "")
            sParam = Replace(sParam, "*", "")
            sParam = Replace(sParam, "(", "")
            sParam = Replace(sParam, ")", "")
            sParam = Replace(sParam, "{", "")
            sParam = Replace(sParam, "}", "")
            sParam = Replace(sParam, "[", "")
            sParam = Replace(sParam, "]", "")
            sParam = Replace(sParam, ";", "")
            sParam = Replace(sParam, "?", "")
            ' The keyword passes run after the character removal and, through the class Replace,
            ' match only the exact upper-case text; " EXEC " also needs a space on each side. A
            ' keyword split by a removed character is joined first and then removed, so "DROP
            ' (TABLE" ends as "".
            sParam = Replace(sParam, "DROP TABLE", "")
            sParam = Replace(sParam, "DROP PROC", "")
            sParam = Replace(sParam, "DROP VIEW", "")
            sParam = Replace(sParam, " EXEC ", "")
        End If
        Return sParam
    End Function
    ''' <summary>
    ''' Will return a NULL or value, depending if the passed value
    '''   is empty
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <returns>Returns a system.DBNull.Value object or return the original value</returns>
    ''' <remarks></remarks>
    Public Function DBValue(ByVal oValue) As Object
        ' Zero and whitespace are kept as values; only Nothing and zero-length text become DBNull.
        If IsNothing(oValue) Then Return System.DBNull.Value
        If Len(oValue.ToString) = 0 Then Return System.DBNull.Value
        Return oValue
    End Function
    Public Function DBValue(ByVal oValue As Object, ByVal AltNullVal As Long) As Object
        If IsNothing(oValue) Then Return System.DBNull.Value
        If Len(oValue.ToString) = 0 Then Return System.DBNull.Value
        If oValue = AltNullVal Then Return System.DBNull.Value
        Return oValue
    End Function
    ''' <summary>
    ''' Chosen for Long arguments. Only a value equal to NullEquivalent becomes DBNull: DBValue(-1,
    ''' -1) gives DBNull and DBValue(5, -1) gives 5.
    ''' </summary>
    Public Function DBValue(ByVal oValue As Long, ByVal NullEquivalent As Long) As Object
        If IsNothing(oValue) Then Return System.DBNull.Value
        If Len(oValue.ToString) = 0 Then Return System.DBNull.Value
        If oValue = NullEquivalent Then Return System.DBNull.Value
        Return oValue
    End Function
    ''' <summary>
    ''' Returns true if value is not DBNull and not Nothing and has a length
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <returns></returns>
    ''' <remarks>False will be returned if a DBNull, Nothing, or the value has no characters</remarks>
    Public Function ValueExists(ByVal sValue) As Boolean
        If IsNothing(sValue) Then Return False
        If System.DBNull.Value.Equals(sValue) Then Return False
        ' Whitespace-only text counts as missing here, whereas Required accepts it: "  " passes
        ' Required but fails ValueExists.
        If Len(sValue.ToString.Trim) = 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Check if value is not DBNull and not Nothing
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sErrorText"></param>
    ''' <returns></returns>
    ''' <remarks>If DBNull or Nothing, adds the error text to the error object, and returns false</remarks>
    Public Function Required(ByVal sValue As Object, _
            ByVal sErrorText As String) As Boolean
        If sValue Is Nothing Then
            ' The error text is added even when it is empty, so ErrorCount rises whatever text is
            ' passed.
            ErrorAdd(sErrorText)
            Return False
        End If
        If IsDBNull(sValue) Then
            ErrorAdd(sErrorText)
            Return False
        End If
        If Len(CStr(sValue)) = 0 Then
            ErrorAdd(sErrorText)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Checks to ensure value length is valid.  If sError is sent
    '''   the input text will
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="Length"></param>
    ''' <param name="sErrorText"></param>
    ''' <returns>Returns true if the value is less or equal to the passed length, or returns false, and add the error text to the ErrorText</returns>
    ''' <remarks></remarks>
    Public Function ValidLength(ByVal sValue As String, _
            ByVal Length As Long, _
            Optional ByVal sErrorText As String = "") As Boolean
        ' Len counts characters and treats Nothing as 0, so Nothing always passes. An error is
        ' recorded only when sErrorText is not empty.
        If Len(sValue) > Length Then
            If sErrorText.Length > 0 Then ErrorAdd(sErrorText)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Will check for a length, and for specific types, and will
    '''   add an error to the ErrorList if it is not a valid value
    ''' </summary>
    ''' <param name="ValidType"></param>
    ''' <param name="sValue"></param>
    ''' <param name="sErrorText"></param>
    ''' <returns>Returns True if the value is valid, or False, and adds the error text to the ErrorText</returns>
    ''' <remarks></remarks>
    Public Function ValidateType(ByVal ValidType As ValidTypes, _
            ByVal sValue As Object, _
            ByVal sErrorText As String) As Boolean
        If sValue Is Nothing Then
            ErrorAdd(sErrorText)
            Return False
        End If

        Select Case ValidType
            Case Utilities.ValidTypes.Email
                Return ValidateEMail(sValue, sErrorText)
            Case Utilities.ValidTypes.Number
                Return ValidateNumber(sValue, sErrorText)
            ' ValidateDate rewrites its ByRef argument, but sValue is ByVal here, so the
            ' normalised date does not reach the caller.
            Case Utilities.ValidTypes.DateValue
                Return ValidateDate(sValue, sErrorText)
        End Select

        ' ValidTypes values other than the three listed fall through to True.
        Return True
    End Function
    ''' <summary>
    ''' Validates if the paramter has a valid email address value
    '''   Due to various assumptions that are checked, the validations
    '''   is not guaranteed
    ''' </summary>
    ''' <param name="Email"></param>
    ''' <param name="sError"></param>
    ''' <returns>Returns true if looks like a valid email address</returns>
    ''' <remarks></remarks>
    Public Function ValidateEMail(ByVal Email As String, _
            Optional ByVal sError As String = "") As Boolean

        If OverrideBlank(Email).Length < 5 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If Email.IndexOf(".") = -1 Or Email.IndexOf("@") = -1 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        ElseIf Email.LastIndexOf(".") < Email.LastIndexOf("@") Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Validates if the paramter has a valid email address value
    '''   Due to various assumptions that are checked, the validations
    '''   is not guaranteed
    ''' </summary>
    ''' <param name="Emails"></param>
    ''' <param name="sError"></param>
    ''' <returns>Returns true if looks like a valid comma or semi-colon delimited list of e-mail addresses</returns>
    ''' <remarks></remarks>
    Public Function ValidateMultipleEMail(ByVal Emails As String, _
            Optional ByVal sError As String = "") As Boolean
        Dim arr() As String
        Dim i As Short

        Emails = Replace(Emails, ",", ";")
        arr = Emails.Split(";")
        For i = 0 To arr.Length - 1
            If Not ValidateEMail(Trim(arr(i))) Then
                ErrorAdd(sError)
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Validates if the specified value is a valid date.
    '''   Due to various assumptions that are checked, the validations
    '''   is not guaranteed
    ''' </summary>
    ''' <param name="oDate"></param>
    ''' <param name="sError"></param>
    ''' <returns>Returns true if the passed value is a valid date</returns>
    ''' <remarks></remarks>
    Public Function ValidateDate(ByRef oDate As String, _
            Optional ByVal sError As String = "") As Boolean
        Dim dtTemp As Date

        If oDate Is Nothing Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If oDate.ToString.Length = 0 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If Not IsDate(oDate) Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        Try
            dtTemp = CDate(oDate)
            ' The bounds are inclusive and, like oDate, are parsed under the current culture, so
            ' their month and day order follows it.
            If dtTemp < CDate("1/1/1760") _
                    Or dtTemp > CDate("6/5/2079") Then
                If sError.Length > 0 Then ErrorAdd(sError)
                Return False
            End If
        Catch
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End Try
        ' On success the caller's string is replaced by its short date in the current culture, and
        ' any time part is dropped.
        oDate = dtTemp.ToShortDateString
        Return True
    End Function

    ''' <summary>
    ''' Returns true if value looks like a number
    ''' </summary>
    ''' <param name="oNumber"></param>
    ''' <param name="sError"></param>
    ''' <returns></returns>
    ''' <remarks>Due to various assumptions that are checked, the validations
    '''   is not guaranteed</remarks>
    Public Function ValidateNumber(ByVal oNumber As Object, _
        Optional ByVal sError As String = "") As Boolean

        If oNumber Is Nothing Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        If oNumber.ToString.Length = 0 Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        ' NaN is rejected by name in addition to the IsNumeric test, which reads text under the
        ' current culture.
        If Not IsNumeric(oNumber) _
                Or oNumber.ToString.ToUpper = "NAN" Then
            If sError.Length > 0 Then ErrorAdd(sError)
            Return False
        End If
        Return True
    End Function
#If Not Framework = "1.01" Then
    ''' <summary>
    ''' Returns a value from the App Settings area in Web.Config
    '''   Note: If a value is sent that does not exist, an error
    '''   will not be generated
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <returns>Returns the config value from the Web.Config files</returns>
    ''' <remarks></remarks>
    Public Function GetAppSetting(ByVal sKey As String) As String
        Dim sValue As String

        Try
            ' A value in HttpContext Application state wins over web.config appSettings. Config
            ' values read here are not stored back, so each miss reads the configuration again. A
            ' key missing from both returns "". Outside a request HttpContext.Current is Nothing,
            ' so the outer Catch returns "" even for keys that exist in web.config.
            If HttpContext.Current.Application(sKey) Is Nothing Then
                Dim Settings As New System.Configuration.AppSettingsReader
                Try
                    sValue = Settings.GetValue(sKey, GetType(String))
                Catch
                    Return ""
                End Try
                Return sValue
            End If
            Return CStr(HttpContext.Current.Application(sKey))
        Catch
            Return ""
        End Try
    End Function
#End If
    ''' <summary>
    ''' Used when updating a DB row.  Chkbox should have a value
    '''   when checked, and be Nothing when not checked.
    ''' </summary>
    ''' <param name="chkBox"></param>
    ''' <returns>Returns an integer equivalent to true or false for databases</returns>
    ''' <remarks></remarks>
    Public Function CheckBoxDBVal(ByVal chkBox) As Integer
        ' Any value other than Nothing counts as checked, including "", "off" and DBNull.
        If IsNothing(chkBox) Then Return 0
        Return 1
    End Function
    ''' <summary>
    ''' Used when updating a DB row.  Chkbox should have a value
    '''   when checked, and be Nothing when not checked.
    ''' </summary>
    ''' <param name="chkBox"></param>
    ''' <returns>Returns a boolean value to indicate true or false</returns>
    ''' <remarks></remarks>
    Public Function CheckBoxBoolVal(ByVal chkBox) As Boolean
        If IsNothing(chkBox) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Will return true if value is 1, false is value is anything else
    ''' </summary>
    ''' <param name="Val"></param>
    ''' <returns>Returns a boolean value to indicate true or false</returns>
    ''' <remarks></remarks>
    Public Function DBBool(ByVal Val) As Boolean
        If Val Is Nothing Then Return False
        If IsDBNull(Val) Then Return False
        If Not IsNumeric(Val) Then Return False
        ' Any non-zero number gives True, such as "2" or -1, not only 1. Text such as "True" is
        ' not numeric and gives False.
        If Val = 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Sets a check box to checked.  The Text that is returned
    '''   is to be inserted into the '<input type=""> value'
    ''' </summary>
    ''' <param name="val"></param>
    ''' <param name="CompareValue"></param>
    ''' <returns>Returns the text "Checked" if the passed value equals the comparison value - otherwise nothing</returns>
    ''' <remarks></remarks>
    Public Function SetChecked(ByVal val As String, _
            Optional ByVal CompareValue As String = "1") As String
        If val Is Nothing Then Return ""
        ' val is trimmed but CompareValue is not, and the match is case-sensitive.
        If val.Trim = CompareValue Then Return "Checked"
        Return ""
    End Function
    ''' <summary>
    ''' Returns a value from a list that is sent into the function.
    '''   The list returned is a string value, if the key is not
    '''   found, or if the list is nothing, then an empty string
    '''   is returned
    ''' </summary>
    ''' <param name="oList"></param>
    ''' <param name="sKey"></param>
    ''' <returns>Get a value from the List</returns>
    ''' <remarks></remarks>
    Public Function ListValue(ByVal oList As Hashtable, ByVal sKey As String) As String
        If oList Is Nothing Then Return ""
        If oList(sKey) Is Nothing Then Return ""
        Return CStr(oList(sKey))
    End Function
    Public Function ListValue(ByVal oList As SortedList, ByVal sKey As String) As String
        If oList Is Nothing Then Return ""
        If oList(sKey) Is Nothing Then Return ""
        Return CStr(oList(sKey))
    End Function
    ''' <summary>
    ''' Will return a String.Empty if value is DBNull or nothing
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OverrideNull(ByVal oValue) As String
        If IsDBNull(oValue) Then Return ""
        If IsNothing(oValue) Then Return ""
        Return CStr(oValue)
    End Function
    ''' <summary>
    ''' Will return a string if value is DBNull or nothing
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <param name="oOverride"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As String) As String
        If IsDBNull(oValue) Then Return oOverride
        If IsNothing(oValue) Then Return oOverride
        Return CStr(oValue)
    End Function
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Double, Optional ByVal RoundTo As Short = 2) As Double
        If IsDBNull(oValue) Then Return oOverride
        If IsNothing(oValue) Then Return oOverride
        ' Math.Round rounds halves to even: 0.125 to 2 places gives 0.12.
        Return Math.Round(CDbl(oValue), RoundTo)
    End Function
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Long) As Long
        If IsDBNull(oValue) Then Return oOverride
        If IsNothing(oValue) Then Return oOverride
        ' The implicit conversion to Long also rounds halves to even (2.5 gives 2, 3.5 gives 4),
        ' and non-numeric text throws.
        Return oValue
    End Function
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Date) As Date
        If IsDBNull(oValue) Then Return oOverride
        If IsNothing(oValue) Then Return oOverride
        Return CDate(oValue)
    End Function
    Public Function OverrideNull(ByVal oValue, ByVal oOverride) As Object
        If IsDBNull(oValue) Then Return oOverride
        If IsNothing(oValue) Then Return oOverride
        Return oValue
    End Function
    ''' <summary>
    ''' Will return the alternate value if blank or nothing is passed in.
    '''   Otherwise will return the original value
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sOverride"></param>
    ''' <returns>Returns the override string if the original value is blank</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String) As String
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        Return sValue.ToString
    End Function
    ''' <summary>
    ''' Will return the alternate value if blank, nothing or non-numeric is passed in.
    '''   Otherwise will return the original value
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sOverride"></param>
    ''' <param name="sErrMsg"></param>
    ''' <returns>Returns the override value if the original value is blank or non-numeric</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Long, Optional ByVal sErrMsg As String = "") As Long
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If Not IsNumeric(sValue) Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            ' A non-numeric value returns sOverride, as a blank one does: ("x", 5) and ("", 5)
            ' both give 5. CLng rounds halves to even, so "2.5" gives 2.
            Return sOverride
        End If
        Return CLng(sValue)
    End Function
    ''' <summary>
    ''' Will return the alternate value if blank, nothing or non-numeric is passed in.
    '''   Otherwise will return the original value
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sOverride"></param>
    ''' <param name="sErrMsg"></param>
    ''' <returns>Returns the override value if the original value is blank or non-numeric</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Double, Optional ByVal sErrMsg As String = "", Optional ByVal RoundTo As Short = 2) As Double
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        ' Here a non-numeric value returns sOverride, and a numeric one is rounded to RoundTo
        ' places.
        If Not IsNumeric(sValue) Or CStr(sValue).ToUpper = "NAN" Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If
        Return Math.Round(CDbl(sValue), RoundTo)
    End Function
    ''' <summary>
    ''' Will return the alternate value if blank, nothing or non-numeric is passed in.
    '''   Otherwise will return the original value
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sOverride"></param>
    ''' <param name="sErrMsg"></param>
    ''' <returns>Returns the override value if the original value is blank or non-numeric</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Date, Optional ByVal sErrMsg As String = "") As Date
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If Not IsDate(sValue) Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            ' A value that is not a date returns sOverride, as a blank one does.
            Return sOverride
        End If
        Return CDate(sValue)
    End Function
    ''' <summary>
    ''' Will return the alternate value if blank, nothing or non-boolean is passed in.
    '''   Otherwise will return the original value
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="sOverride"></param>
    ''' <param name="sErrMsg"></param>
    ''' <returns>Returns the override value if the original value is blank or non-boolean</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Boolean, Optional ByVal sErrMsg As String = "") As Boolean
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        ' Only "true" or "false", in any letter case, convert. "1" or "yes" records sErrMsg and
        ' returns sOverride.
        If UCase(sValue.ToString) = "TRUE" Or UCase(sValue.ToString) = "FALSE" Then Return CBool(sValue)
        If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
        Return sOverride
    End Function
    ''' <summary>
    ''' Will return a "" if the value passed is nothing or empty
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <returns>Returns an empty string, if the value is blank</returns>
    ''' <remarks></remarks>
    Public Function OverrideBlank(ByVal sValue) As String
        Return OverrideBlank(sValue, "")
    End Function
    ''' <summary>
    ''' Rolls up the Date field comparing a parent row Date
    '''   Value and the value of the specified roll field name.
    '''   If parent's value is blank it is overwritten with the
    '''   first child value, or if the parent roll up value is
    '''   older then the child's roll up value it is overwritten
    '''   with the children versions value.
    ''' </summary>
    ''' <param name="oDataView">Existing DataView object passed by Reference</param>
    ''' <param name="sKeyField">Field to compare i.e. RecID</param>
    ''' <param name="sParentKeyField">Field to check i.e. ParentRecID</param>
    ''' <param name="sRollupFieldName">Field rolling up, i.e. Cost, Duration</param><remarks></remarks>
    Public Sub RollupDates(ByRef oDataView As DataView, _
            ByVal sKeyField As String, _
            ByVal sParentKeyField As String, _
            ByVal sRollupFieldName As String, _
            ByVal Direction As DateDirection)
        Dim sSort As String

        If oDataView Is Nothing Then Exit Sub

        ' The setup matches RollupValues: moDataView points at the caller's view, sorted by key
        ' for Find, and the caller's Sort is restored at the end. Parents receive their result in
        ' sRollupFieldName itself, replacing their own dates.
        sSort = oDataView.Sort
        Dim sFilter As String = oDataView.RowFilter
        moDataView = oDataView
        moDataView.Sort = sKeyField
        RollupDate(0, oDataView.Table.Copy.DefaultView, _
            sKeyField, sParentKeyField, sRollupFieldName, _
            sRollupFieldName, Direction)
        oDataView.Sort = sSort
        oDataView.RowFilter = sFilter

    End Sub
    ''' <summary>
    ''' Rolls up the Values in a field and stores the value
    '''   back into a parent row.
    ''' </summary>
    ''' <param name="lCurrentParentKey">Current parent row being rolled up</param>
    ''' <param name="oDataView">Existing DataView object passed by Reference</param>
    ''' <param name="sKeyField">Field to compare i.e. RecID</param>
    ''' <param name="sParentKeyField">Field to check i.e. ParentRecID</param>
    ''' <param name="sRollupFieldName">Field rolling up, i.e. Cost, Duration</param><remarks></remarks>
    Private Function RollupDate(ByVal lCurrentParentKey As Long, _
            ByVal oDataView As DataView, _
            ByVal sKeyField As String, _
            ByVal sParentKeyField As String, _
            ByVal sRollupFieldName As String, _
            ByVal sParentRollupFieldName As String, _
            ByVal Direction As DateDirection) As String
        Dim odrv As DataRowView
        ' Works like Rollup: reads come from copies that hold the values from before the roll-up,
        ' and results go to the caller's view. Each parent gets the chosen date among its leaf
        ' descendants, and blank leaves are ignored.
        Dim ovw As DataView = oDataView.Table.Copy.DefaultView
        Dim dRollup As String = ""
        Dim dChildRollup As String = ""
        Dim i As Long

        oDataView.RowFilter = sParentKeyField & " = " & lCurrentParentKey.ToString
        For Each odrv In oDataView

            ovw.RowFilter = sParentKeyField & " = " & odrv(sKeyField)
            '** If there is a child row, get its roll up value
            '**   and roll it up one level
            If ovw.Count > 0 Then
                dChildRollup = RollupDate(CLng(odrv(sKeyField)), _
                    oDataView.Table.Copy.DefaultView, sKeyField, _
                    sParentKeyField, sRollupFieldName, _
                    sParentRollupFieldName, Direction)

                '** We must find the child row in the original dataview
                '**   this is because rolling up the date à changes the
                '**   the grand parent view when rolling up from the child
                moDataView.Sort = sKeyField
                moDataView.RowFilter = ""
                i = OverrideNull(moDataView.Find(odrv(sKeyField)), -1)
                ' When no leaf below has a date the result is "", which DBValue stores as DBNull.
                If i > -1 Then moDataView(i)(sParentRollupFieldName) = _
                    DBValue(dChildRollup)

                ' Newest keeps the smaller, earlier date and Oldest the larger, later one. Leaves
                ' dated the 1st and the 9th of the same month give the 1st under Newest and the
                ' 9th under Oldest.
                If Direction = DateDirection.Newest Then
                    If Len(dChildRollup) > 0 Then
                        If Len(dRollup) > 0 Then
                            If CDate(dRollup) > CDate(dChildRollup) Then dRollup = dChildRollup
                        Else
                            dRollup = dChildRollup
                        End If
                    End If
                Else
                    If Len(dChildRollup) > 0 Then
                        If Len(dRollup) > 0 Then
                            If CDate(dRollup) < CDate(dChildRollup) Then dRollup = dChildRollup
                        Else
                            dRollup = dChildRollup
                        End If
                    End If
                End If
            Else
                If Direction = DateDirection.Newest Then
                    ' Dates pass through text: CStr of the leaf value on the way in and CDate on
                    ' the way back, both under the current culture.
                    If Len(OverrideNull(odrv(sRollupFieldName))) > 0 Then
                        If Len(dRollup) > 0 Then
                            If CDate(dRollup) > CDate(OverrideNull(odrv(sRollupFieldName))) Then _
                                dRollup = OverrideNull(odrv(sRollupFieldName))
                        Else
                            dRollup = OverrideNull(odrv(sRollupFieldName))
                        End If
                    End If
                Else
                    If Len(OverrideNull(odrv(sRollupFieldName))) > 0 Then
                        If Len(dRollup) > 0 Then
                            If CDate(dRollup) < CDate(OverrideNull(odrv(sRollupFieldName))) Then _
                                dRollup = OverrideNull(odrv(sRollupFieldName))
                        Else
                            dRollup = OverrideNull(odrv(sRollupFieldName))
                        End If
                    End If
                End If
            End If
        Next

        Return dRollup

    End Function
    ''' <summary>
    ''' Rolls up the Values in a field and stores the value back
    '''   in its parent row.  Only works for numeric values that
    '''   can be summed.
    ''' </summary>
    ''' <param name="oDataView">Existing DataView object passed by Reference</param>
    ''' <param name="sKeyField">Field to compare i.e. RecID</param>
    ''' <param name="sParentKeyField">Field to check i.e. ParentRecID</param>
    ''' <param name="sRollupFieldName">Field rolling up, i.e. Cost, Duration</param><remarks></remarks>
    Public Sub RollupValues(ByRef oDataView As DataView, _
            ByVal sKeyField As String, _
            ByVal sParentKeyField As String, _
            ByVal sRollupFieldName As String)
        Dim sSort As String

        If oDataView Is Nothing Then Exit Sub

        ' moDataView refers to the caller's own view, so the sums land in the caller's rows, and
        ' sorting it by key lets Find locate them. The walk reads a copy of the whole table, so
        ' rows hidden by the caller's RowFilter are rolled up too. Here sRollupFieldName is both
        ' source and target, so each parent's own value is replaced by the sum of its leaves.
        sSort = oDataView.Sort
        Dim sFilter As String = oDataView.RowFilter
        moDataView = oDataView
        moDataView.Sort = sKeyField
        ' The total for the rows under key 0 is returned but not kept.
        Rollup(0, oDataView.Table.Copy.DefaultView, _
            sKeyField, sParentKeyField, sRollupFieldName, _
            sRollupFieldName)
        oDataView.Sort = sSort
        oDataView.RowFilter = sFilter

    End Sub
    ''' <summary>
    ''' Rolls up the Values in a field and stores the value back
    '''   in its parent row.  Only works for numeric values that
    '''   can be summed.  The parent roll-up value can be assigned
    '''   to a different parent row.
    ''' </summary>
    ''' <param name="oDataView">Existing DataView object passed by Reference</param>
    ''' <param name="sKeyField">Field to compare i.e. RecID</param>
    ''' <param name="sParentKeyField">Field to check i.e. ParentRecID</param>
    ''' <param name="sRollupFieldName">Field rolling up, i.e. Cost, Duration</param><remarks></remarks>
    Public Sub RollupValues(ByRef oDataView As DataView, _
            ByVal sKeyField As String, _
            ByVal sParentKeyField As String, _
            ByVal sRollupFieldName As String, _
            ByVal sParentRollupFieldName As String)
        Dim sSort As String

        If oDataView Is Nothing Then Exit Sub

        sSort = oDataView.Sort
        moDataView = oDataView
        moDataView.Sort = sKeyField
        Dim sFilter As String = oDataView.RowFilter
        ' This overload clears the caller's RowFilter before the walk, and puts it back afterwards.
        moDataView.RowFilter = ""
        Rollup(0, oDataView.Table.Copy.DefaultView, _
            sKeyField, sParentKeyField, sRollupFieldName, _
            sParentRollupFieldName)
        oDataView.Sort = sSort
        oDataView.RowFilter = sFilter
    End Sub
    ''' <summary>
    ''' Rolls up the Values in a field and stores the value
    '''   back into a parent row.  Only works for numeric values
    '''   that can be summed.
    ''' </summary>
    ''' <param name="lCurrentParentKey">Current parent row being rolled up</param>
    ''' <param name="oDataView">Existing DataView object passed by Reference</param>
    ''' <param name="sKeyField">Field to compare i.e. RecID</param>
    ''' <param name="sParentKeyField">Field to check i.e. ParentRecID</param>
    ''' <param name="sRollupFieldName">Field rolling up, i.e. Cost, Duration</param><remarks></remarks>
    Private Function Rollup(ByVal lCurrentParentKey As Long, _
            ByVal oDataView As DataView, _
            ByVal sKeyField As String, _
            ByVal sParentKeyField As String, _
            ByVal sRollupFieldName As String, _
            ByVal sParentRollupFieldName As String) As Double
        Dim odrv As DataRowView
        ' Both views are copies of the table. oDataView lists the children of lCurrentParentKey,
        ' and ovw is probed to see whether each child has children of its own. Every value read
        ' here is the value from before the roll-up began, because sums are written only to the
        ' caller's view through moDataView. A parent's own stored value is never read once it has
        ' children, so each parent ends up with the sum of its leaf descendants. Example: row 1
        ' has children 2 (leaf, 5) and 3, and row 3 has child 4 (leaf, 7); row 3 receives 7 and
        ' row 1 receives 12. Each call copies the whole table twice, so the work grows with rows
        ' times parents.
        Dim ovw As DataView = oDataView.Table.Copy.DefaultView
        Dim dRollup As Double = 0
        Dim dChildRollup As Double = 0
        Dim i As Long

        ' Keys are written into the filter text, so key values must be numeric. The walk starts at
        ' parent key 0: only rows that reach 0 through their parent links are visited, and a cycle
        ' in those links would recurse without end.
        oDataView.RowFilter = sParentKeyField & " = " & lCurrentParentKey.ToString
        For Each odrv In oDataView

            ovw.RowFilter = sParentKeyField & " = " & odrv(sKeyField)
            '** If there is a child row, get its roll up value
            '**   and roll it up one level
            If ovw.Count > 0 Then
                dChildRollup = Rollup(CLng(odrv(sKeyField)), _
                    oDataView.Table.Copy.DefaultView, sKeyField, _
                    sParentKeyField, sRollupFieldName, _
                    sParentRollupFieldName)

                '** We must find the child row in the original dataview
                '**   this is because rolling up the date à changes the
                '**   the grand parent view when rolling up from the child
                moDataView.Sort = sKeyField
                moDataView.RowFilter = ""
                i = OverrideNull(moDataView.Find(odrv(sKeyField)), -1)
                If i > -1 Then moDataView(i)(sParentRollupFieldName) = dChildRollup

                dRollup += dChildRollup
            Else
                ' A leaf adds its own value. DBNull counts as 0, and the Double overload of
                ' OverrideNull rounds to 2 places, so a leaf holding 3.14159 contributes 3.14.
                dRollup += OverrideNull(odrv(sRollupFieldName), 0.0)
            End If
        Next

        Return dRollup

    End Function
    ''' <summary>
    ''' Saves an DataView object into a DataSet's Table, then saves it
    '''   in Xml to a disk file.
    ''' </summary>
    ''' <param name="oObject"></param>
    ''' <param name="sFileName"></param><remarks></remarks>
    Public Sub SaveObject(ByVal oObject As DataView, ByVal sFileName As String)
        Dim odst As New DataSet

        ' The table is copied because a DataTable can belong to only one DataSet. The copy holds
        ' every row of the table, not just those the view's filter shows, and WriteXml(String)
        ' writes no schema.
        odst.Tables.Add(oObject.Table.Copy)
        odst.WriteXml(sFileName)

    End Sub
    ''' <summary>
    ''' Will return a string of a percentage.
    ''' Formula: Value1 / Value2
    ''' </summary>
    ''' <param name="Value1"></param>
    ''' <param name="Value2"></param>
    ''' <param name="DecimalPlaces"></param>
    ''' <param name="EndString"></param>
    ''' <returns>Returns a String of the percentage of the number</returns>
    ''' <remarks></remarks>
    Public Function PercentageString(ByVal Value1 As Decimal, _
            ByVal Value2 As Decimal, _
            Optional ByVal DecimalPlaces As Short = 2, _
            Optional ByVal EndString As String = " %")
        Dim decNum As Decimal

        decNum = SafeDiv(Value1, Value2, 0)
        decNum = Math.Round(decNum * 100, DecimalPlaces)
        ' When both inputs are negative the result is made negative, so (-1, -4) gives "(-25.00)
        ' %" just as (1, -4) does. Negative results are bracketed and keep their minus sign, with
        ' two spaces before the default " %". A zero or non-numeric Value2 gives "0 %", and the
        ' decimal separator follows the current culture.
        If Value1 < 0 And Value2 < 0 Then decNum = decNum * -1
        If decNum < 0 Then
            Return "(" & decNum.ToString & ") " & EndString
        Else
            Return decNum.ToString & EndString
        End If
    End Function
    ''' <summary>
    ''' 12/6/2004
    '''   Divides two values, and returns the result.
    '''   If the Value2 is 0, Null, DBNull, or non-numeric
    '''   then the passed Fail return value is returned
    ''' </summary>
    ''' <param name="Val1"></param>
    ''' <param name="Val2"></param>
    ''' <param name="FailReturn"></param>
    ''' <returns>Returns the result of the Val1 divided by Val2</returns>
    ''' <remarks></remarks>
    Public Function SafeDiv(ByVal Val1, ByVal Val2, _
            Optional ByVal FailReturn = 0)
        '** return if either value is nothing
        If Val1 Is Nothing Or _
                Val2 Is Nothing Then Return FailReturn

        '** return if either value is dbnull
        If IsDBNull(Val1) Or _
                IsDBNull(Val2) Then Return FailReturn

        '** return if either value is not numeric
        If Not IsNumeric(Val1) Or _
                Not IsNumeric(Val2) Then Return FailReturn

        '** return if second value is zero
        If Val2 = 0 Then Return FailReturn

        '** everything looks good, divide and return result
        Return (Val1 / Val2)
    End Function
#If Not Framework = "1.01" Then
#Region "String Building"
    ''' <summary>
    ''' 12/6/2004
    ''' Will setup a dropdown control to match a dataview object, using
    ''' the TextFieldName o display the data, and the ValueFieldName as
    ''' the value.  The control will be blank if the dv object is nothing
    '''   or an empty object was passed.
    ''' </summary>
    ''' <param name="ctl">System.Web.UI.WebControls.DropDownList Object</param>
    ''' <param name="dv">System.Data.DataView Object</param>
    ''' <param name="sTextField">Field name of text to display</param>
    ''' <param name="sValueField">Field name of test to return as value</param>
    ''' <remarks></remarks>
    Public Sub DDCtlBuildList(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal dv As System.Data.DataView, _
            ByVal sTextField As String, _
            ByVal sValueField As String)
        If IsNothing(dv) Then
            ' With no view, a single blank item is inserted ahead of any items the control already
            ' holds.
            ctl.Items.Insert(0, New System.Web.UI.WebControls.ListItem(""))
            Exit Sub
        End If
        ctl.DataSource = dv
        ctl.DataTextField = sTextField
        ctl.DataValueField = sValueField
        ctl.DataBind()
    End Sub
    ''' <summary>
    ''' 12/6/2004
    ''' Will setup a dropdown control to match a dataview object, using
    ''' the TextFieldName o display the data, and the ValueFieldName as
    ''' the value.  The control will be setup with a blank value
    '''   as the first value when the dv is nothing - In this case
    '''   only one value will be in the control.
    ''' </summary>
    ''' <param name="ctl">System.Web.UI.WebControls.DropDownList Object</param>
    ''' <param name="dv">System.Data.DataView Object</param>
    ''' <param name="sTextField">Field name of text to display</param>
    ''' <param name="sValueField">Field name of test to return as value</param>
    ''' <param name="sPromptText"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlBuildList(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal dv As System.Data.DataView, _
            ByVal sTextField As String, _
            ByVal sValueField As String, _
            ByVal sPromptText As String)
        If Not IsNothing(dv) Then
            ctl.DataSource = dv
            ctl.DataTextField = sTextField
            ctl.DataValueField = sValueField
            ctl.DataBind()
        End If
        ' The prompt goes in after DataBind because binding rebuilds the item list (unless
        ' AppendDataBoundItems is set) and would drop an item inserted earlier. Built from text
        ' alone, the prompt's value equals its text.
        ctl.Items.Insert(0, New System.Web.UI.WebControls.ListItem(sPromptText))
    End Sub
    ''' <summary>
    ''' 12/6/2004
    ''' Will setup a dropdown control to match a dataview object, using
    ''' the TextFieldName o display the data, and the ValueFieldName as
    ''' the value.  The control will be setup with a blank value
    '''   as the first value, passed as part of the parameters.  The
    '''   passed first entry will be shown even if the dv object is
    '''   empty or nothing.  It is possible to send nothing as both
    '''   the display text and value, and have no values loaded into
    '''   the control.
    ''' </summary>
    ''' <param name="ctl">System.Web.UI.WebControls.DropDownList Object</param>
    ''' <param name="dv">System.Data.DataView Object</param>
    ''' <param name="sTextField">Field name of text to display</param>
    ''' <param name="sValueField">Field name of test to return as value</param>
    ''' <param name="sPromptText"></param>
    ''' <param name="sPromptValue"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlBuildList(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal dv As System.Data.DataView, _
            ByVal sTextField As String, _
            ByVal sValueField As String, _
            ByVal sPromptText As String, _
            ByVal sPromptValue As String)
        If Not IsNothing(dv) Then
            ctl.DataSource = dv
            ctl.DataTextField = sTextField
            ctl.DataValueField = sValueField
            ctl.DataBind()
        End If
        ctl.Items.Insert(0, New System.Web.UI.WebControls.ListItem(sPromptText, sPromptValue))
    End Sub
    ''' <summary>
    ''' Will add a line to the top - position 0 of a dropdown list
    '''   The next set of data populated into the control should
    '''   be the same datatype as what was added, otherwise you
    '''   will get a type match error.  For example, if the
    '''   passed variables are strings, then the next data bind to the
    '''   dropdown should be bound to a string, not an int32 or other
    '''   type.
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="sText"></param>
    ''' <param name="sValue"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlAddToTop(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal sText As String, _
            ByVal sValue As String)
        ctl.Items.Insert(0, New System.Web.UI.WebControls.ListItem(sText, sValue))
    End Sub
    ''' <summary>
    ''' Will add a line to a dropdown list at a given position.
    '''   The next set of data populated into the control should
    '''   be the same datatype as what was added, otherwise you
    '''   will get a type match error.  For example, if the
    '''   passed variables are strings, then the next data bind to the
    '''   dropdown should be bound to a string, not an int32 or other
    '''   type.
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="iPosition"></param>
    ''' <param name="sText"></param>
    ''' <param name="sValue"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlAddAtPosition(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal iPosition As Integer, _
            ByVal sText As String, _
            ByVal sValue As String)
        ctl.Items.Insert(iPosition, New System.Web.UI.WebControls.ListItem(sText, sValue))
    End Sub
    ''' <summary>
    ''' 12/6/2004
    ''' Will set an existing dropdown list control to the
    ''' using the val parameter which will be the value
    ''' not the text, that will be set. For this to work
    ''' Option. the UseValues property of the drop down list
    '''   must be TRUE.
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="val"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlSetList(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal val As Object)
        Dim li As System.Web.UI.WebControls.ListItem
        ' Matching is on Value, exact and case-sensitive. A DropDownList with two selected items
        ' throws when rendered, so the old selection is cleared first.
        li = ctl.Items.FindByValue(val.ToString)
        If Not IsNothing(li) Then
            ctl.ClearSelection()
            li.Selected = True
        End If
    End Sub
    ''' <summary>
    ''' 12/6/2004
    ''' Will set an existing dropdown list control to the
    ''' value of the val object.  If the object does not
    '''   exist then the text passed in sDisplayText will be
    '''   added as the first entry.
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="val"></param>
    ''' <param name="sDisplayText"></param>
    ''' <remarks></remarks>
    Public Sub DDCtlSetList(ByRef ctl As System.Web.UI.WebControls.DropDownList, _
            ByVal val As Object, ByVal sDisplayText As String)
        Dim li As System.Web.UI.WebControls.ListItem
        li = ctl.Items.FindByValue(val.ToString)
        If Not IsNothing(li) Then
            ctl.ClearSelection()
            li.Selected = True
            Exit Sub
        End If
        ' The new item is inserted but not selected. At position 0 it shows only while nothing
        ' else is selected, since a DropDownList with no selection displays its first item.
        ctl.Items.Insert(0, New System.Web.UI.WebControls.ListItem(sDisplayText, CStr(val)))
    End Sub
    ''' <summary>
    ''' 12/6/2004
    ''' Used to build the DropDownString using the same key
    '''   as both the display value and the return value. the
    '''   sDelimiter is used to parse the values in sList.  A
    '''   single value can be sent in sList without the delimter.
    ''' </summary>
    ''' <param name="sList"></param>
    ''' <param name="sDelimiter"></param>
    ''' <returns>String object that contains a string of options to be placed within a SELECT tag</returns>
    ''' <remarks></remarks>
    Public Function DDBuildDropDown(ByVal sList As String, _
            ByVal sDelimiter As String, _
            ByVal sPromptText As String) As String
        Dim sBuilder As New StringBuilder
        Dim arr As Array
        Dim i As Long

        If sPromptText Is Nothing Then sPromptText = ""
        If sList Is Nothing Or sDelimiter Is Nothing Then
            Return "<option value=''>" & sPromptText & "</option>"
        End If
        If sList.Length = 0 Then
            Return "<option value=''>" & sPromptText & "</option>"
        End If

        ' sPromptText is written without encoding, so it must already be valid HTML text.
        sBuilder.Append("<option value=''>" & sPromptText & "</option>")
        ' String.Split here takes characters, not a string, so a multi-character delimiter does
        ' not split on the whole string. Empty items between two delimiters become options with an
        ' empty value.
        arr = sList.Split(sDelimiter)
        For i = 0 To UBound(arr)
            sBuilder.Append("<option value='" & EncodeOption(arr(i)) & "'>" & EncodeOption(arr(i)) & "</option>")
        Next
        Return sBuilder.ToString

    End Function
    ''' <summary>
    ''' 12/6/2004
    ''' Used to build the DropDownString just displaying the
    '''   values found in the list.
    ''' </summary>
    ''' <param name="sList"></param>
    ''' <param name="sDelimiter"></param>
    ''' <returns>String object that contains a string of options to be placed within a SELECT tag</returns>
    ''' <remarks></remarks>
    Public Function DDBuildDropDown(ByVal sList As String, _
            ByVal sDelimiter As String, _
            Optional ByVal OptionIfEmpty As Boolean = True) As String
        Dim sReturn As String
        Dim sBuilder As New StringBuilder
        Dim arr As Array
        Dim i As Long

        ' A Nothing list or delimiter with OptionIfEmpty False returns Nothing. An empty list
        ' returns one blank option whatever OptionIfEmpty says.
        If Not sList Is Nothing And Not sDelimiter Is Nothing Then
            If sList.Length = 0 Then
                sReturn = "<option value=''></option>"
            Else
                arr = sList.Split(sDelimiter)
                For i = 0 To UBound(arr)
                    sBuilder.Append("<option value='" & EncodeOption(arr(i)) & "'>" & EncodeOption(arr(i)) & "</option>")
                Next
                sReturn = sBuilder.ToString
            End If
        ElseIf OptionIfEmpty Then
            sReturn = "<option value=''></option>"
        End If
        Return sReturn
    End Function
    ''' <summary>
    ''' 12/6/2004
    ''' Used to build the DropDownString using the values in the
    '''   fields passed in.
    ''' </summary>
    ''' <param name="dv"></param>
    ''' <param name="sDisplayText"></param>
    ''' <param name="sValueText"></param>
    ''' <returns>String object that contains a string of options to be placed within a SELECT tag</returns>
    ''' <remarks></remarks>
    Public Function DDBuildDropDown(ByVal dv As DataView, _
            ByVal sDisplayText As String, _
            ByVal sValueText As String, _
            Optional ByVal OptionIfEmpty As Boolean = True) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        If dv Is Nothing Then
            If OptionIfEmpty Then Return "<option value=''></option>"
            Return ""
        End If
        ' A missing field yields a single warning option instead of an exception.
        If Not dv.Table.Columns.Contains(sDisplayText) Then Return "<option value=''>********** Display Field Does Not Exist *******************</option>"
        If Not dv.Table.Columns.Contains(sValueText) Then Return "<option value=''>********** Display Field Does Not Exist *******************</option>"
        ' Emptiness is judged on the table, not the view, so a RowFilter hiding every row gives ""
        ' rather than the blank option.
        If dv.Table.Rows.Count = 0 Then
            If OptionIfEmpty Then Return "<option value=''></option>"
        End If
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next
        Return sbuilder.ToString
    End Function
    ''' <summary>
    ''' 12/6/2004
    ''' Used to build the DropDownString using the values in the
    '''   fields passed in.  The PromptText is always inserted as
    '''   the first entry, with a nothing value.
    ''' </summary>
    ''' <param name="dv"></param>
    ''' <param name="sDisplayText"></param>
    ''' <param name="sValueText"></param>
    ''' <param name="sPromptText"></param>
    ''' <returns>String object that contains a string of options to be placed within a SELECT tag</returns>
    ''' <remarks></remarks>
    Public Function DDBuildDropDown(ByVal dv As DataView, _
            ByVal sDisplayText As String, _
            ByVal sValueText As String, _
            ByVal sPromptText As String) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        sbuilder.Append("<option value=''>" & sPromptText & "</option>")

        If dv Is Nothing Then Return sbuilder.ToString
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next

        Return sbuilder.ToString
    End Function
    ''' <summary>
    ''' 12/6/2004
    ''' Used to build the DropDownString using the values in the
    '''   fields passed in.  The passed first entry is inserted as
    '''   the first value, with a nothing value inside the Select tag.
    ''' </summary>
    ''' <param name="dv"></param>
    ''' <param name="sDisplayText"></param>
    ''' <param name="sValueText"></param>
    ''' <param name="sPromptText"></param>
    ''' <param name="sPromptValue"></param>
    ''' <returns>String object that contains a string of options to be placed within a SELECT tag</returns>
    ''' <remarks></remarks>
    Public Function DDBuildDropDown(ByVal dv As DataView, _
            ByVal sDisplayText As String, _
            ByVal sValueText As String, _
            ByVal sPromptText As String, _
            ByVal sPromptValue As String) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        ' sPromptValue and sPromptText are written without encoding, so sPromptValue must not
        ' contain a single quote.
        sbuilder.Append("<option value='" & sPromptValue & "'>" & sPromptText & "</option>")

        If dv Is Nothing Then Return sbuilder.ToString
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next

        Return sbuilder.ToString
    End Function
    Private Function EncodeOption(ByVal Value As Object) As String
        ' HttpUtility.HtmlEncode also turns an apostrophe into &#39;, which keeps a value inside
        ' the single-quoted value attributes built here. Nothing and DBNull become an empty
        ' string.
        Return HttpUtility.HtmlEncode(OverrideNull(Value))
    End Function
    ''' <summary>
    ''' Sets the selected value in the drop down list
    '''   The passed value should be in a single quote, to provided
    '''   two values, that will not match: "Test'Value"
    '''   In the html page: "Test" would match option=Test'
    '''   and "Value" would match '>Value<
    '''   Rather if only "Test" is sent, the function will check
    '''   to make sure t =Test' is found in the html
    ''' </summary>
    ''' <param name="sDropDown"></param>
    ''' <param name="sValue"></param>
    ''' <returns>Returns the HTML text with "SELECTED" entered in it</returns>
    ''' <remarks></remarks>
    Public Function DDSetSelected(ByVal sDropDown As String, _
            ByVal sValue As String) As String
        Dim intPos As Integer

        If sDropDown Is Nothing Then Return "<option value=''></option>"
        If sValue Is Nothing Then Return sDropDown

        ' The value is matched together with its surrounding single quotes and in encoded form, as
        ' the builders here write it. So "TX" matches value='TX' but not display text or a longer
        ' value such as 'TXA'. " Selected " is placed right after the closing quote: <option
        ' value='TX'>Texas</option> becomes <option value='TX' Selected >Texas</option>. Only the
        ' first match is marked, and an empty sValue matches a prompt written with value=''.
        sValue = "'" & EncodeOption(sValue) & "'"
        intPos = sDropDown.IndexOf(sValue)
        If intPos > 1 Then
            intPos += sValue.Length
            sDropDown = sDropDown.Insert(intPos, " Selected ")
        End If
        Return sDropDown
    End Function
    ''' <summary>
    ''' Will add a line to the top - position 0 of a dropdown list
    '''   The next set of data populated into the control should
    '''   be the same datatype as what was added, otherwise you
    '''   will get a type match error.  For example, if the
    '''   passed variables are strings, then the next data bind to the
    '''   dropdown should be bound to a string, not an int32 or other
    '''   type.  This is the Html string form of the utility
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="sText"></param>
    ''' <remarks></remarks>
    Public Sub DDAddToTop(ByRef ctl As String, _
            ByVal sText As String)
        ctl = "<option value=''>" & sText & "</option>" & ctl
    End Sub
    ''' <summary>
    ''' Will add a line to the top - position 0 of a dropdown list
    '''   The next set of data populated into the control should
    '''   be the same datatype as what was added, otherwise you
    '''   will get a type match error.  For example, if the
    '''   passed variables are strings, then the next data bind to the
    '''   dropdown should be bound to a string, not an int32 or other
    '''   type.  This is the Html string form of the utility.
    ''' </summary>
    ''' <param name="ctl"></param>
    ''' <param name="sText"></param>
    ''' <param name="sValue"></param>
    ''' <remarks></remarks>
    Public Sub DDAddToTop(ByRef ctl As String, _
            ByVal sText As String, _
            ByVal sValue As String)
        ' Text and value are written as given, without encoding.
        ctl = "<option value='" & sValue & "'>" & sText & "</option>" & ctl
    End Sub
    Public Function DDBuildStateDropDown(Optional ByVal AbbrevOnly As Boolean = False, Optional ByVal ShowCanada As Boolean = False) As String
        Dim sBuilder As StringBuilder

        sBuilder = New StringBuilder
        ' Values are always the two-letter codes; AbbrevOnly changes only the displayed text. No
        ' blank option is added here; the overload taking Prompt adds one with an empty value.
        If AbbrevOnly Then
            sBuilder.Append("<option value='AL'>AL</option>")
            sBuilder.Append("<option value='AK'>AK</option>")
            sBuilder.Append("<option value='AR'>AR</option>")
            sBuilder.Append("<option value='AZ'>AZ</option>")
            sBuilder.Append("<option value='CA'>CA</option>")
            sBuilder.Append("<option value='CO'>CO</option>")
            sBuilder.Append("<option value='CT'>CT</option>")
            sBuilder.Append("<option value='DC'>DC</option>")
            sBuilder.Append("<option value='DE'>DE</option>")
            sBuilder.Append("<option value='FL'>FL</option>")
            sBuilder.Append("<option value='GA'>GA</option>")
            sBuilder.Append("<option value='HI'>HI</option>")
            sBuilder.Append("<option value='IA'>IA</option>")
            sBuilder.Append("<option value='ID'>ID</option>")
            sBuilder.Append("<option value='IL'>IL</option>")
            sBuilder.Append("<option value='IN'>IN</option>")
            sBuilder.Append("<option value='KS'>KS</option>")
            sBuilder.Append("<option value='KY'>KY</option>")
            sBuilder.Append("<option value='LA'>LA</option>")
            sBuilder.Append("<option value='MA'>MA</option>")
            sBuilder.Append("<option value='MD'>MD</option>")
            sBuilder.Append("<option value='ME'>ME</option>")
            sBuilder.Append("<option value='MI'>MI</option>")
            sBuilder.Append("<option value='MN'>MN</option>")
            sBuilder.Append("<option value='MO'>MO</option>")
            sBuilder.Append("<option value='MS'>MS</option>")
            sBuilder.Append("<option value='MT'>MT</option>")
            sBuilder.Append("<option value='NC'>NC</option>")
            sBuilder.Append("<option value='ND'>ND</option>")
            sBuilder.Append("<option value='NE'>NE</option>")
            sBuilder.Append("<option value='NH'>NH</option>")
            sBuilder.Append("<option value='NJ'>NJ</option>")
            sBuilder.Append("<option value='NM'>NM</option>")
            sBuilder.Append("<option value='NV'>NV</option>")
            sBuilder.Append("<option value='NY'>NY</option>")
            sBuilder.Append("<option value='OH'>OH</option>")
            sBuilder.Append("<option value='OK'>OK</option>")
            sBuilder.Append("<option value='OR'>OR</option>")
            sBuilder.Append("<option value='PA'>PA</option>")
            sBuilder.Append("<option value='RI'>RI</option>")
            sBuilder.Append("<option value='SC'>SC</option>")
            sBuilder.Append("<option value='SD'>SD</option>")
            sBuilder.Append("<option value='TN'>TN</option>")
            sBuilder.Append("<option value='TX'>TX</option>")
            sBuilder.Append("<option value='UT'>UT</option>")
            sBuilder.Append("<option value='VA'>VA</option>")
            sBuilder.Append("<option value='VT'>VT</option>")
            sBuilder.Append("<option value='WA'>WA</option>")
            sBuilder.Append("<option value='WI'>WI</option>")
            sBuilder.Append("<option value='WV'>WV</option>")
            sBuilder.Append("<option value='WY'>WY</option>")
        Else
            sBuilder.Append("<option value='AL'>Alabama</option>")
            sBuilder.Append("<option value='AK'>Alaska</option>")
            sBuilder.Append("<option value='AR'>Arkansas</option>")
            sBuilder.Append("<option value='AZ'>Arizona</option>")
            sBuilder.Append("<option value='CA'>California</option>")
            sBuilder.Append("<option value='CO'>Colorado</option>")
            sBuilder.Append("<option value='CT'>Connecticut</option>")
            sBuilder.Append("<option value='DC'>District of Columbia</option>")
            sBuilder.Append("<option value='DE'>Delaware</option>")
            sBuilder.Append("<option value='FL'>Florida</option>")
            sBuilder.Append("<option value='GA'>Georgia</option>")
            sBuilder.Append("<option value='HI'>Hawaii</option>")
            sBuilder.Append("<option value='IA'>Iowa</option>")
            sBuilder.Append("<option value='ID'>Idaho</option>")
            sBuilder.Append("<option value='IL'>Illinois</option>")
            sBuilder.Append("<option value='IN'>Indiana</option>")
            sBuilder.Append("<option value='KS'>Kansas</option>")
            sBuilder.Append("<option value='KY'>Kentucky</option>")
            sBuilder.Append("<option value='LA'>Louisiana</option>")
            sBuilder.Append("<option value='MA'>Massachusetts</option>")
            sBuilder.Append("<option value='MD'>Maryland</option>")
            sBuilder.Append("<option value='ME'>Maine</option>")
            sBuilder.Append("<option value='MI'>Michigan</option>")
            sBuilder.Append("<option value='MN'>Minnesota</option>")
            sBuilder.Append("<option value='MO'>Missouri</option>")
            sBuilder.Append("<option value='MS'>Mississippi</option>")
            sBuilder.Append("<option value='MT'>Montana</option>")
            sBuilder.Append("<option value='NC'>North Carolina</option>")
            sBuilder.Append("<option value='ND'>North Dakota</option>")
            sBuilder.Append("<option value='NE'>Nebraska</option>")
            sBuilder.Append("<option value='NH'>New Hampshire</option>")
            sBuilder.Append("<option value='NJ'>New Jersey</option>")
            sBuilder.Append("<option value='NM'>New Mexico</option>")
            sBuilder.Append("<option value='NV'>Nevada</option>")
            sBuilder.Append("<option value='NY'>New York</option>")
            sBuilder.Append("<option value='OH'>Ohio</option>")
            sBuilder.Append("<option value='OK'>Oklahoma</option>")
            sBuilder.Append("<option value='OR'>Oregon</option>")
            sBuilder.Append("<option value='PA'>Pennsylvania</option>")
            sBuilder.Append("<option value='RI'>Rhode Island</option>")
            sBuilder.Append("<option value='SC'>South Carolina</option>")
            sBuilder.Append("<option value='SD'>South Dakota</option>")
            sBuilder.Append("<option value='TN'>Tennessee</option>")
            sBuilder.Append("<option value='TX'>Texas</option>")
            sBuilder.Append("<option value='UT'>Utah</option>")
            sBuilder.Append("<option value='VA'>Virgina</option>")
            sBuilder.Append("<option value='VT'>Vermont</option>")
            sBuilder.Append("<option value='WA'>Washington</option>")
            sBuilder.Append("<option value='WI'>Wisconsin</option>")
            sBuilder.Append("<option value='WV'>West Virgina</option>")
            sBuilder.Append("<option value='WY'>Wyoming</option>")
        End If

        If ShowCanada Then
            If AbbrevOnly Then
                sBuilder.Append("<option value='AB'>AB</option>")
                sBuilder.Append("<option value='BC'>BC</option>")
                sBuilder.Append("<option value='MB'>MB</option>")
                sBuilder.Append("<option value='NB'>NB</option>")
                sBuilder.Append("<option value='NF'>NF</option>")
                sBuilder.Append("<option value='NS'>NS</option>")
                sBuilder.Append("<option value='NT'>NT</option>")
                sBuilder.Append("<option value='NU'>NU</option>")
                sBuilder.Append("<option value='ON'>ON</option>")
                sBuilder.Append("<option value='PE'>PE</option>")
                sBuilder.Append("<option value='QC'>QC</option>")
                sBuilder.Append("<option value='SK'>SK</option>")
                sBuilder.Append("<option value='YT'>YT</option>")
            Else
                sBuilder.Append("<option value='AB'>Alberta</option>")
                sBuilder.Append("<option value='BC'>British Columbia</option>")
                sBuilder.Append("<option value='MB'>Manitoba</option>")
                sBuilder.Append("<option value='NB'>New Brunswick</option>")
                sBuilder.Append("<option value='NF'>Newfoundland</option>")
                sBuilder.Append("<option value='NS'>Nova Scotia</option>")
                sBuilder.Append("<option value='NT'>Northwest Territories</option>")
                sBuilder.Append("<option value='NU'>Nunavut</option>")
                sBuilder.Append("<option value='ON'>Ontario</option>")
                sBuilder.Append("<option value='PE'>Prince Edward Island</option>")
                sBuilder.Append("<option value='QC'>Quebec</option>")
                sBuilder.Append("<option value='SK'>Saskatchewan</option>")
                sBuilder.Append("<option value='YT'>Yukon</option>")
            End If
        End If

        Return sBuilder.ToString
    End Function
    Public Function DDBuildStateDropDown(ByVal Prompt As String, Optional ByVal AbbrevOnly As Boolean = False, Optional ByVal ShowCanada As Boolean = False) As String
        Dim sBuilder As StringBuilder

        sBuilder = New StringBuilder
        sBuilder.Append("<option value=''>" & Prompt & "</option>")
        sBuilder.Append(DDBuildStateDropDown(AbbrevOnly, ShowCanada))

        Return sBuilder.ToString
    End Function
#End Region
    ''' <summary>
    ''' Converts a number to its Word Equivalent.
    ''' Whole number is converted to word and fraction part is always represented as a fraction.
    ''' All negative numbers supported.
    ''' </summary>
    ''' <param name="strNumber">String form of number with or without fraction part.</param>
    ''' <returns>Storng form of number in word</returns>
    Public Function NumberToWords(ByVal strNumber As String) As String
        Dim currency_word As String
        Dim paiseStr, rupeesStr As String
        Dim paise, num100 As String
        Dim i As Long
        Dim isNegative As Boolean
        Dim currency As Boolean = True

        'While money in word forms is written in Form "Rupees X, Paise YY Only." where X, YY are
        'in words, e.g. Rupees Forty Five, Paise Thirty Only.
        'the static part of the above statement is separated in variables for easy 
        'modification if required.
        Dim wholeWord As String
        Dim decimalPlaces As String = "."
        Dim currSuffix As String = ""

        'If parameter passed is not numeric, exit gracefully
        If Not IsNumeric(strNumber) Then
            ' A non-numeric input returns Nothing, not an empty string.
            Exit Function
        End If

        'if parameter passed is Zero too, return zero as a word and dont covert it
        If Val(strNumber) = 0 Then
            ' Only inputs whose Val is 0 stop here, so "0.00" and "-0" give " Zero" with no
            ' fraction, while "0.75" goes on. The leading space comes from the empty currSuffix.
            wholeWord = "Zero"
            If currency Then
                wholeWord = currSuffix + " " + wholeWord
            End If

            'return result
            NumberToWords = wholeWord

            Exit Function
        End If


        'if parameter passed is Negative number, adjust the flag and work with +ve number
        If Math.Sign(CDbl(strNumber)) = -1 Then
            isNegative = True
            ' Only the first character is dropped, so a negative number must start with a single
            ' minus sign.
            strNumber = Mid(strNumber, 2)
        End If

        'If Number passed is with fractional part, separate the whole number and fraction part
        i = InStr(strNumber, decimalPlaces)
        If i > 0 Then

            'If exchange currency passed, extract paise, or else extract decimals 
            If currency Then
                'it must be truncated at 2 decimals.
                paiseStr = Mid(strNumber, i + 1)

                ' The fraction is kept as text and never rounded. One digit is padded ("5" gives
                ' 50/100), more than two digits get a point after the second ("255" gives
                ' 25.5/100), and an all-zero fraction gives 00/100. A trailing point with no
                ' digits, as in "12.", adds no fraction at all.
                If paiseStr <> "" Then
                    If Val(paiseStr) > 0 Then
                        If Len(paiseStr) > 2 Then
                            paiseStr = Left(paiseStr, 2) + "." + Mid(paiseStr, 3)
                        ElseIf Len(paiseStr) = 1 Then
                            paiseStr = paiseStr & "0"
                        End If

                        If (i > 1) Then
                            ' With no digits before the point, as in ".5", the "and" is left out.
                            paise = " and " + paiseStr + "/100 "
                        Else
                            paise = paiseStr + "/100 "
                        End If
                    Else
                        paise = " and 00/100 "
                    End If
                End If

            Else
                'Extract decimal part from string and convert to word
                Dim ii As Long
                paiseStr = Mid(strNumber, i + 1)
                'TO get decimal part
                If paiseStr <> "" Then
                    If Val(paiseStr) > 0 Then
                        For ii = 1 To Len(paiseStr)
                            paise = paise & " " & StripPart(Ones, CLng(Mid(paiseStr, ii, 1)) - 1, 6)
                        Next
                        paise = decimalPlaces & paise
                    End If
                End If
            End If

            'Whole part
            rupeesStr = Left(strNumber, i - 1)
            'separation ends here
        Else
            'w/o fractional part supplied
            paise = " and 00/100 "
            rupeesStr = strNumber

        End If

        'If length of whole part is not in the multiple of 3, prefix it with Zeros to make
        'working easy, Yes, Some zeros are added at the begining
        If Len(rupeesStr) Mod 3 <> 0 Then

            ' Pads the whole part to full groups of three digits: "1234" becomes "001234" and "45"
            ' becomes "045".
            i = 3 - (Len(rupeesStr) Mod 3)
            rupeesStr = Left("000", i) + rupeesStr

        End If

        'If number is less than thousand, Convert it in straight manner, as in this case
        'generalized function will not work, 2, 20, 200 are exceptions i.e two hundred not 
        'two hundred and, while in their forms two thousand, twenty thousand, two hundred thousand
        'Normal function will work. (and occurs here and there)
        'This tweak has helped in making the function more clear
        If Len(rupeesStr) = 3 Then

            ' NumbersUpto999 receives the text as a Long, so "045" is read as 45, and "000"
            ' returns Nothing.
            wholeWord = NumbersUpto999(rupeesStr)
            wholeWord = wholeWord + paise
            wholeWord = Trim(wholeWord)

            If Len(wholeWord) > 0 Then
                wholeWord = UCase(Left(wholeWord, 1)) + Mid(wholeWord, 2)
            End If
            If currency Then
                wholeWord = currSuffix + " " + wholeWord
            End If

            If isNegative Then
                wholeWord = "- " + wholeWord
            End If

        Else
            'For more than thousand, the number is split in groups of three digits
            'using the US Convention (thousand, million etc.)

            i = -1
            wholeWord = ""

            While Len(rupeesStr) > 0

                num100 = Right(rupeesStr, 3)

                'Remove the grouped number from string
                If Len(rupeesStr) > 3 Then
                    rupeesStr = Left(rupeesStr, Len(rupeesStr) - 3)
                Else
                    num100 = rupeesStr
                    rupeesStr = ""
                End If

                currency_word = NumbersUpto999(num100)
                If Len(currency_word) > 0 Then
                    ' Groups are taken from the right. The scale index starts at -1, so the lowest
                    ' group has no scale word; then come thousand, million and so on. A 000 group
                    ' is skipped, so 1000000 gives "one million". USThousands ends at quadrillion,
                    ' so a seventh group gets no scale word. Example: "1234.5" gives " One
                    ' thousand two hundred and thirty four and 50/100".
                    wholeWord = Trim(currency_word + " " + StripPart(USThousands, i, 12) + " " + wholeWord)
                End If


                i += 1

            End While

            wholeWord = wholeWord + paise
            wholeWord = Trim(wholeWord)

            If Len(wholeWord) > 0 Then
                wholeWord = UCase(Left(wholeWord, 1)) + Mid(wholeWord, 2)
            End If

            If currency Then
                ' currSuffix is empty, so every result starts with a space. A negative result then
                ' reads "-  " followed by the words: "-1234" gives "-  One thousand two hundred
                ' and thirty four and 00/100".
                wholeWord = currSuffix + " " + wholeWord
            End If

            If isNegative Then
                wholeWord = "- " + wholeWord
            End If

        End If

        'return result
        NumberToWords = wholeWord
    End Function

    'This function is to handle Indian rupees
    Private Function NumbersUptoCrore(ByVal mNumber As Long) As String
        Dim RetVal, tmpVal As String
        Dim iVal As Long

        If mNumber > 9999999 Then
            'Not converting numbers in more than 9 figures
        Else
            If mNumber > 99999 And mNumber <= 9999999 Then
                iVal = mNumber \ 100000   'calculate Lakhs
                mNumber = mNumber Mod 100000
                tmpVal = NumbersUpto99(iVal) + " lakh "
            End If

            If mNumber > 999 And mNumber <= 99999 Then
                iVal = mNumber \ 1000
                mNumber = mNumber Mod 1000
                tmpVal = tmpVal & NumbersUpto99(iVal) & " thousand "
            End If

            RetVal = Trim(tmpVal)

            tmpVal = NumbersUpto999(mNumber)

            If Len(tmpVal) > 0 Then
                RetVal = RetVal & " " & tmpVal
            End If
        End If

        Return RetVal

    End Function

    'This function is to handle numbers less than thousand
    Private Function NumbersUpto999(ByVal NumLessThan1000 As Long) As String

        Dim RetVal As String
        Dim tmpVal As String

        ' Zero and values above 999 return Nothing, which callers treat as no words for that
        ' group.
        If NumLessThan1000 <= 0 Or NumLessThan1000 > 999 Then
            'error
            Exit Function
        End If

        'One hundred
        If NumLessThan1000 > 99 Then

            Dim strVal As Long
            strVal = (NumLessThan1000 \ 100) - 1

            NumLessThan1000 = NumLessThan1000 Mod 100

            tmpVal = StripPart(Ones, strVal, 6) + " hundred"

            RetVal = tmpVal

        End If

        tmpVal = Trim(NumbersUpto99(NumLessThan1000))

        If Len(RetVal) > 0 And Len(tmpVal) > 0 Then
            ' "and" joins the hundreds to the rest: 305 gives "three hundred and five", while 300
            ' gives "three hundred".
            RetVal = RetVal + " and " + tmpVal
        Else
            RetVal = RetVal + tmpVal
        End If

        Return Trim(RetVal)
    End Function

    'These strings hold the values in form of words
    Const Ones As String = "one   two   three four  five  six   seven eight nine  ten   "
    Const Teens As String = "eleven    twelve    thirteen  fourteen  fifteen   sixteen   seventeen eighteen  nineteen  "
    ''' <summary>
    ''' Slot 0 is blank because ten is taken from Ones; NumbersUpto99 reaches Tens only for 20 and
    ''' above.
    ''' </summary>
    Const Tens As String = "        twenty  thirty  forty   fifty   sixty   seventy eighty  ninety  "
    Const USThousands As String = "thousand    million     billion     trillion    quadrillion "

    'This function is to handle numbers less than hundred
    Private Function NumbersUpto99(ByVal NumLessThan99 As Long) As String
        Dim strVal As Long
        Dim RetVal As String

        If NumLessThan99 <= 0 Or NumLessThan99 > 99 Then
            'shows error
            Exit Function
        End If

        ' 11 to 19 come from Teens, and 1 to 10 come from Ones. 20 to 99 combine a Tens word with
        ' an optional Ones word, so 42 gives "forty two".
        If NumLessThan99 >= 11 And NumLessThan99 <= 19 Then
            strVal = NumLessThan99 - 11
            RetVal = StripPart(Teens, strVal, 10)

        Else

            If NumLessThan99 > 10 Then

                strVal = (NumLessThan99 \ 10) - 1

                NumLessThan99 = NumLessThan99 Mod 10

                RetVal = StripPart(Tens, strVal, 8)

            End If

            If NumLessThan99 > 0 Then

                Dim tmpVal As String
                tmpVal = StripPart(Ones, NumLessThan99 - 1, 6)

                If (RetVal <> "") Then


                    RetVal = RetVal + " " + tmpVal
                Else
                    RetVal = tmpVal
                End If

            End If

            RetVal = Trim(RetVal)

        End If

        Return RetVal
    End Function

    'Function to extract a value from Teen, Tens, Ones, Thousans string
    Private Function StripPart(ByVal EntireString As String, _
                ByVal NumberToConvert As Long, _
                ByVal Offset As Long) As String

        Dim tmpString As String
        ' Each word list is a run of fixed-width slots padded with spaces: Ones uses 6 characters,
        ' Teens 10, Tens 8 and USThousands 12, and Offset must equal that width. Slot n starts at
        ' n * Offset + 1; for example, StripPart(Tens, 2, 8) reads characters 17 to 24 and trims
        ' them to "thirty". An index of -1 gives "", which the thousands loop uses for the lowest
        ' group, and an index past the end also gives "".
        If NumberToConvert <> -1 Then
            tmpString = Mid(EntireString, (NumberToConvert * Offset) + 1, Offset)
        Else
            tmpString = ""
        End If

        Return Trim(tmpString)
    End Function
    Private Sub SetupTable(ByVal sLine As String, _
            ByVal sDelimiter As String, _
            Optional ByVal sStringQualifier As String = """")
        Dim X As Char
        Dim i, intFieldCount As Long
        Dim fOpenField As Boolean
        Dim fFirstChar As Boolean = True
        Dim sPreviousChar As Char
        Dim sFieldValue As String

        ' The header line defines the columns: each name is trimmed and upper-cased, and every
        ' column is typed String. Data is replaced on each call, and LINEDATA is appended last to
        ' hold the raw record text.
        Data = New DataTable()
        For i = 0 To Len(sLine) - 1

            X = sLine(i)
            If X = sDelimiter Then
                If fOpenField Then
                    '** comma may belong to the current value
                    '**   need to check for the end of the string qualifier
                    If sPreviousChar = sStringQualifier Then
                        '** end of string qualifier, therefore end of the value
                        '**   and not part of it.
                        '** add column, if column does not exist
                        '**   if not set error flag
                        If Not Data.Columns.Contains(sFieldValue) Then
                            Data.Columns.Add(Trim(sFieldValue).ToUpper, System.Type.GetType("System.String"))
                        Else
                            ErrorAdd("There are duplicate columns specified")
                            Exit Sub
                        End If
                        fFirstChar = True
                        fOpenField = False
                        sFieldValue = ""
                    Else
                        '** Still part of the value
                        sFieldValue = sFieldValue & X
                        fFirstChar = False
                    End If
                    '** Check for the end of the sString if the string ends with a delimiter
                    If i = Len(sLine) - 1 And intFieldCount <= Data.Columns.Count Then
                        If Not Data.Columns.Contains(sFieldValue) Then
                            Data.Columns.Add(Trim(sFieldValue).ToUpper, System.Type.GetType("System.String"))
                        Else
                            ErrorAdd("There are duplicate columns specified")
                            Exit Sub
                        End If
                        fFirstChar = True
                        fOpenField = False
                        sFieldValue = ""
                    End If
                Else
                    ' add column, if column does not exist
                    If Not Data.Columns.Contains(sFieldValue) Then
                        Data.Columns.Add(Trim(sFieldValue).ToUpper, System.Type.GetType("System.String"))
                    Else
                        ErrorAdd("There are duplicate columns specified")
                        Exit Sub
                    End If
                    fFirstChar = True
                    fOpenField = False
                    sFieldValue = ""
                End If
            Else
                If fFirstChar Then
                    If X = sStringQualifier Then
                        fOpenField = True
                    Else
                        '** not open field, must be closed field
                        '** add text and comma to current field value
                        fOpenField = False
                        sFieldValue = sFieldValue & X
                        If i = Len(sLine) - 1 Then
                            '** add column, if column does not exist
                            '**   if not set error flag
                            If Not Data.Columns.Contains(sFieldValue) Then
                                Data.Columns.Add(Trim(sFieldValue).ToUpper, System.Type.GetType("System.String"))
                            Else
                                ErrorAdd("There are duplicate columns specified")
                                Exit Sub
                            End If
                            fFirstChar = True
                            fOpenField = False
                            sFieldValue = ""
                        End If
                    End If
                Else
                    '** add text to current field
                    '** ignore quotes, if that comes up
                    If X <> sStringQualifier Then
                        sFieldValue = sFieldValue & X
                    End If

                    '** Check for end of record
                    If i = Len(sLine) - 1 Then
                        '** add column, if column does not exist
                        '**   if not set error flag
                        If Data.Columns.Contains(sFieldValue) = False Then
                            Data.Columns.Add(Trim(sFieldValue).ToUpper, System.Type.GetType("System.String"))
                        Else
                            ErrorAdd("There are duplicate columns specified")
                            Exit Sub
                        End If
                        fFirstChar = True
                        fOpenField = False
                        sFieldValue = ""
                    End If
                End If
                fFirstChar = False
            End If
            sPreviousChar = X
        Next
        '** Add row text to the table
        Data.Columns.Add("LINEDATA", System.Type.GetType("System.String"))
    End Sub
    Private Sub AddData(ByVal oText As IO.StreamReader, _
            ByVal sDelimiter As String, _
            Optional ByVal sStringQualifier As String = """")
        Dim sData As String
        Dim X As Char
        Dim i, intFieldCount As Integer
        Dim fOpenField As Boolean
        Dim fFirstChar As Boolean = True
        Dim sPreviousChar As Char
        Dim sFieldValue As String
        Dim drw As DataRow
        Dim intMaxFields As Long
        Dim LINEDELIMITER As String = vbCrLf
        Dim extraData As String

        '** Prime the data buffer
        sData = oText.ReadLine
        ' A record may span several physical lines. While a quoted field is still open, the next
        ' line is trimmed and joined with CR LF. Reaching end of file with the field still open
        ' records an error and stops, keeping the rows already added.
        While IsOpenLine(sData, sDelimiter, sStringQualifier)
            extraData = oText.ReadLine
            If extraData Is Nothing Then
                '** increment the counter to keep reading the text as there should
                '**   be more lines to add to get a full field.  If no more lines
                '**   exist then end with an error
                ErrorAdd("The file has an open field and can not be imported")
                Exit Sub
            End If
            sData &= LINEDELIMITER & Trim(extraData)
        End While
        ' LINEDATA is the last column added by SetupTable, so Count - 1 is its index.
        intMaxFields = Data.Columns.Count - 1
        While Not sData Is Nothing
            drw = Data.NewRow
            fFirstChar = True
            intFieldCount = 0
            sFieldValue = ""
            '** Add row text to the table
            drw("LINEDATA") = sData

            For i = 0 To Len(sData) - 1
                ' Fields are trimmed and stored by position. Inside a quoted field the qualifier
                ' characters are dropped and delimiters are kept as text. Columns with no field on
                ' a line stay DBNull.
                X = sData(i)
                If X = sDelimiter Then
                    If fOpenField Then
                        '** comma may belong to the current value
                        '**   need to check for the end of the string qualifier
                        If sPreviousChar = sStringQualifier Then
                            '** end of string qualifier, therefore end of the value
                            '**   and not part of it.
                            '** add field if field count is less then field max
                            '**   if the count is more, then what the heck,
                            '**   do not store the value
                            drw(intFieldCount) = Trim(sFieldValue)
                            intFieldCount += 1
                            fFirstChar = True
                            fOpenField = False
                            sFieldValue = ""
                        Else
                            '** Still part of the value
                            sFieldValue = sFieldValue & X
                            fFirstChar = False
                        End If
                        '** Check for the end of the sString if the string ends with a delimiter
                        If i = Len(sData) - 1 And intFieldCount <= Data.Columns.Count Then
                            '** add field if field count is less then field max
                            '**   if the count is more, then what the heck,
                            '**   do not store the value
                            drw(intFieldCount) = Trim(sFieldValue)
                            intFieldCount += 1
                            fFirstChar = True
                            fOpenField = False
                            sFieldValue = ""
                        End If
                    Else
                        '** add field if field count is less then field max
                        '**   if the count is more, then what the heck,
                        '**   do not store the value
                        drw(intFieldCount) = Trim(sFieldValue)
                        intFieldCount += 1
                        fFirstChar = True
                        fOpenField = False
                        sFieldValue = ""
                    End If
                Else
                    If fFirstChar Then
                        If X = sStringQualifier Then
                            fOpenField = True
                        Else
                            '** not open field, must be closed field
                            '** add text and comma to current field value
                            fOpenField = False
                            sFieldValue = sFieldValue & X
                            If i = Len(sData) - 1 Then
                                '** add field if field count is less then field max
                                '**   if the count is more, then what the heck,
                                '**   do not store the value.  If the field count
                                '**   is less, good chance a CR needs to be inserted
                                drw(intFieldCount) = Trim(sFieldValue)
                                intFieldCount += 1
                                fFirstChar = True
                                fOpenField = False
                                sFieldValue = ""
                            End If
                        End If
                    Else
                        '** add text to current field
                        '** ignore quotes, if that comes up
                        If Not (X = sStringQualifier And fOpenField) Then
                            sFieldValue = sFieldValue & X
                        End If

                        '** Check for end of record
                        If i = Len(sData) - 1 Then
                            '** add field if field count is less then field max
                            '**   if the count is more, then what the heck,
                            '**   do not store the value.  If the field count
                            '**   is less, good chance a CR needs to be inserted
                            drw(intFieldCount) = Trim(sFieldValue)
                            intFieldCount += 1
                            fFirstChar = True
                            fOpenField = False
                            sFieldValue = ""
                        End If
                    End If
                    fFirstChar = False
                End If
                sPreviousChar = X
                If intFieldCount > intMaxFields Then
                    '** Do not import line with more fields than what is expected
                    '** Return to calling code, and move to the next line in the file
                    Exit For
                End If
            Next

            '** Add the data to the table
            Data.Rows.Add(drw)

            sData = oText.ReadLine
            While IsOpenLine(sData, sDelimiter, sStringQualifier)
                extraData = oText.ReadLine
                If extraData Is Nothing Then
                    '** increment the counter to keep reading the text as there should
                    '**   be more lines to add to get a full field.  If no more lines
                    '**   exist then end with an error
                    ErrorAdd("The file has an open field and can not be imported")
                    Exit Sub
                End If
                sData &= LINEDELIMITER & Trim(extraData)
            End While
        End While
    End Sub
    Public Function IsOpenLine(ByRef sLine As Object, _
            ByVal sDelimiter As String, _
            Optional ByVal sStringQualifier As String = """") As Boolean
        Dim i, x As Integer
        Dim fOpenLine As Boolean = False
        Dim sChar As String = ""
        Dim sPrev As String = ""
        Dim intFieldCount As Long = Len(sLine)

        x = 0
        ' Scans one character at a time. A field opens when the qualifier is the first character
        ' or follows a delimiter. It closes at a delimiter right after a qualifier, or at a
        ' qualifier in the last position. With , and ": a,"b,c gives True, while a,"b,c" and
        ' a,"b",c give False. Nothing has length 0 and gives False, which ends the read loops in
        ' AddData at end of file. The delimiter and qualifier must be single characters to ever
        ' match.
        For i = 1 To intFieldCount
            sChar = Mid(sLine, i, 1)
            If fOpenLine Then
                If i = intFieldCount And sChar = sStringQualifier Then
                    '** End of the PutFile, close the qualifier
                    fOpenLine = False
                ElseIf sChar = sDelimiter And sPrev = sStringQualifier Then
                    '** last character was a string qualifier and this character
                    '**   is a delimiter, the end of the field
                    fOpenLine = False
                End If
            Else
                If i = 1 And sChar = sStringQualifier Then
                    '** If the first character is a string qualifier then open it up
                    fOpenLine = True
                ElseIf sChar = sStringQualifier And sPrev = sDelimiter Then
                    '** If the previous character is a delimiter, and the current character is
                    '**   a string qualifier then open it up
                    fOpenLine = True
                End If
            End If
            sPrev = sChar
        Next

        Return fOpenLine
    End Function
    Public Sub WriteToFile(ByVal sPath As String, ByVal sText As String)
        ' StreamWriter(path) creates or overwrites the file and writes UTF-8 without a byte order
        ' mark.
        Dim oText As New System.IO.StreamWriter(sPath)
        oText.Write(sText)
        oText.Close()
    End Sub
    Public Sub LogMessage(ByVal ms As String, _
                 Optional ByVal ClearLog As Boolean = False)

        ' Every I/O error is swallowed, so logging never raises. ClearLog replaces the file's
        ' content with ms.
        Try
            If ClearLog Then
                WriteToFile(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesUtilities.txt", ms)
            Else
                If FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Then
                    Dim objStreamWriter As System.IO.StreamWriter
                    objStreamWriter = New System.IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesUtilities.txt", True)
                    objStreamWriter.WriteLine(ms)
                    objStreamWriter.Close()
                    objStreamWriter = Nothing
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Because this member is named Replace, every unqualified Replace call in this class,
    ''' including those in ToHTML, DBSafe and ValidateMultipleEMail, binds here rather than to the
    ''' Visual Basic Strings.Replace. Matching is therefore ordinal and case-sensitive, Nothing or
    ''' DBNull input gives "", and an empty SearchFor makes String.Replace throw.
    ''' </summary>
    Public Function Replace(ByVal Search As Object, ByVal SearchFor As String, ByVal ReplaceWith As String) As String
        If Search Is Nothing Then Return ""
        If IsDBNull(Search) Then Return ""
        Replace = OverrideBlank(Search.ToString.Replace(SearchFor, ReplaceWith))
    End Function
    ''' <summary>
    ''' Used to copy all files and subfolders to a different location.
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <param name="Destination"></param>
    ''' <param name="IncludeSubfolders"></param>
    ''' <param name="OverWrite"></param>
    ''' <returns>String will be blank if the operation is successful, otherwise contains the error message</returns>
    ''' <remarks></remarks>
    Public Function CopyFolder(ByVal Source As String, ByVal Destination As String, Optional ByVal IncludeSubfolders As Boolean = True, Optional ByVal OverWrite As Boolean = True) As String
        Dim sFolder As String
        Dim sFolders() As String
        Dim i, intPos As Integer
        Dim sFiles() As String
        Dim sFile As String
        Dim sError As String = ""
        Try
            Source = EndsWith(Source, "\")
            Destination = EndsWith(Destination, "\")
            ' Destination itself must exist; only subfolders are created, each one before the
            ' recursive call that fills it. A folder name is the text after its last backslash.
            If IncludeSubfolders Then
                sFolders = System.IO.Directory.GetDirectories(Source)
                For i = 0 To sFolders.GetUpperBound(0)
                    intPos = sFolders(i).LastIndexOf("\")
                    sFolder = sFolders(i).Substring(intPos + 1, sFolders(i).Length - (intPos + 1))
                    If Not System.IO.Directory.Exists(Destination & sFolder) Then
                        System.IO.Directory.CreateDirectory(Destination & sFolder)
                    End If
                    sError = sError & CopyFolder(sFolders(i), Destination & sFolder, IncludeSubfolders, OverWrite)
                Next
            End If
            sFiles = System.IO.Directory.GetFiles(Source)
            For i = 0 To sFiles.GetUpperBound(0)
                intPos = sFiles(i).LastIndexOf("\")
                sFile = sFiles(i).Substring(intPos + 1, sFiles(i).Length - (intPos + 1))
                Try
                    ' A failing file adds its message and ". " to the result, and the copy goes on
                    ' with the next file. An existing file when OverWrite is False fails this way.
                    System.IO.File.Copy(sFiles(i), Destination & sFile, OverWrite)
                Catch e As Exception
                    sError = sError & e.Message & ". "
                End Try
            Next
        Catch e As Exception
            sError = sError & e.Message & ". "
        End Try
        Return sError
    End Function
    ''' <summary>
    ''' Use to set or unset all the folders and files in the selected folder path and if
    '''   include subfolders is true all the subfolders.
    ''' </summary>
    ''' <param name="FolderPath"></param>
    ''' <param name="SetReadOnly"></param>
    ''' <param name="IncludeSubfolders"></param>
    ''' <remarks></remarks>
    Public Sub SetFolderReadonly(ByVal FolderPath As String, ByRef SetReadOnly As Boolean, Optional ByVal IncludeSubfolders As Boolean = True)
        Dim i As Integer
        Try
            FolderPath = EndsWith(FolderPath, "\")
            If IncludeSubfolders Then
                Dim sFolders() As String = IO.Directory.GetDirectories(FolderPath)
                If sFolders.Length > 0 Then
                    For i = 0 To sFolders.GetUpperBound(0)
                        SetFolderReadonly(sFolders(i), SetReadOnly, IncludeSubfolders)
                    Next
                End If
            End If
            Dim sFiles() As String = IO.Directory.GetFiles(FolderPath)
            For i = 0 To sFiles.GetUpperBound(0)
                Try
                    If SetReadOnly Then
                        ' SetAttributes replaces all attributes, so ReadOnly also clears Hidden,
                        ' Archive and the rest, and Normal clears them all. Only files change,
                        ' folders keep their attributes, and failures are ignored per file.
                        IO.File.SetAttributes(sFiles(i), IO.FileAttributes.ReadOnly)
                    Else
                        IO.File.SetAttributes(sFiles(i), IO.FileAttributes.Normal)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub
#End If
End Class
