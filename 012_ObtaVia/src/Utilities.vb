' Shared helpers for a web application. They turn null, DBNull and blank values into typed
' defaults, build SQL literal text and date ranges, and encrypt query strings and legacy auth
' tokens through a lazily created Encryptor. They also read settings, check files and folders,
' edit XML nodes, strip HTML and post HTTP requests. Most string helpers route through
' OverrideNull or OverrideBlank, and this class's own Replace also ends in OverrideBlank, so
' script-block removal happens inside many unrelated calls. Encrypt and Decrypt share one
' Encryptor field that Dispose releases and the next call rebuilds. httpPostXML installs
' process-wide ServicePointManager settings before each request, using the nested certificate
' class.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml
Imports System.Net
Imports System.Web

''' <summary>
''' The only instance state is the two fields below, so every other member works purely from its
''' arguments, configuration, the file system or the current request.
''' </summary>
Public Class Utilities

    ''' <summary>
    ''' Created on the first Encrypt or Decrypt call and shared by both; Dispose sets it to Nothing
    ''' so a later call builds a fresh one.
    ''' </summary>
    Private enc As Encryptor
    ''' <summary>
    ''' Created with each Utilities instance; httpPostXML hands its CheckValidationResult to
    ''' ServicePointManager as the global certificate callback.
    ''' </summary>
    Private certPolicy As New CertAllPolicy()
    ''' <summary>
    ''' Consumed by DateRange; a value outside 1 to 9 matches no Case there, so the ByRef dates come
    ''' back unchanged.
    ''' </summary>
    Enum Range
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
    'LEGACY  - DEPRECIATED -- Will Return a new MINTV2 Token based on legacy args. Hopefully trace logs will tell us when to remove this function.
    Public Function getEncryptedAuthToken(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal daysToExpire As Long = 5) As String
        ' With MintV2 on, the legacy arguments are passed to AuthTicket.Mint with scope "session".
        ' Math.Max clamps the lifetime to at least one day, so daysToExpire of 0 or -3 still
        ' yields a token that expires one day from now in UTC.
        If AuthTicket.MintV2Enabled() Then
            Return AuthTicket.Mint(userKey, companyKey, "session", DateTime.UtcNow.AddDays(Math.Max(daysToExpire, 1)), "")
        Else
            ' Legacy token text is a random number from 1 to 100, the user key, the company key
            ' and a UTC expiry in 12-hour month-first format, joined by pipes and then encrypted.
            ' Rnd returns values in [0,1), so Int(100*Rnd()+1) falls in 1..100. Here daysToExpire
            ' is not clamped.
            Return Me.Encrypt(CInt(Int((100 * Rnd()) + 1)) & "|" & userKey & "|" & companyKey & "|" & Date.Now.ToUniversalTime.AddDays(daysToExpire).ToString("MM/dd/yyyy hh:mm:ss tt"))
        End If
    End Function

    'LEGACY  - DEPRECIATED -- Will Return a new MINTV2 Token based on legacy args. Hopefully trace logs will tell us when to remove this function.
    Public Function getEncryptedAuthToken(ByVal userKey As Long, ByVal companyKey As Long, ByVal expireTime As String) As String
        If AuthTicket.MintV2Enabled() Then
            Dim tokenExpiresAt As DateTime
            ' TryParse reads the string in the current culture; text it cannot parse falls back to
            ' five days from now in UTC.
            If Not DateTime.TryParse(expireTime, tokenExpiresAt) Then tokenExpiresAt = DateTime.UtcNow.AddDays(5)
            Return AuthTicket.Mint(userKey, companyKey, "session", tokenExpiresAt, "")
        Else
            ' The legacy branch embeds expireTime verbatim without parsing it, so the token
            ' carries whatever format the caller supplied.
            Return Me.Encrypt(CInt(Int((100 * Rnd()) + 1)) & "|" & userKey & "|" & companyKey & "|" & expireTime)
        End If
    End Function

    ''' <summary>
    ''' Returns 1 only when OverrideNull yields a true value; DBNull takes the override False and
    ''' gives 0.
    ''' </summary>
    Public Function BoolToDB(ByVal oValue As Object) As Int16
        If OverrideNull(oValue, False) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' A second call does nothing more, because enc is already Nothing after the first.
    ''' </summary>
    Public Sub Dispose()
        If Not IsNothing(enc) Then enc.Dispose()
        enc = Nothing
    End Sub 'Dispose 

    ''' <summary>
    ''' Backslashes are doubled first so that the backslashes added by the quote escapes below are
    ''' not doubled again; reversing the order would turn \' into \\'. OverrideNull also turns
    ''' DBNull or Nothing into "" and removes script blocks.
    ''' </summary>
    Public Function JSSafe(ByVal oVal As Object, Optional ByVal bReplaceByBlank As Boolean = False) As String
        Dim iResult As String = Replace(OverrideNull(oVal), "\", "\\")
        ' Blank mode deletes both quote kinds. Otherwise both single and double quotes become
        ' backslash plus single quote.
        If bReplaceByBlank Then
            iResult = Replace(iResult, "'", "")
            iResult = Replace(iResult, """", "")
        Else
            iResult = Replace(iResult, "'", "\'")
            iResult = Replace(iResult, """", "\'")
        End If
        ' Example: a"b;c</d becomes a\'b;c</d after the quote step, then a\'bc</d without the
        ' semicolon, then a\'bc<\/d. The "</" rewrite keeps the text from closing an enclosing
        ' script element, and CRLF pairs become <br>.
        iResult = Replace(iResult, ";", "")
        iResult = Replace(iResult, "</", "<\/")
        iResult = Replace(iResult, vbCrLf, "<br>")
        Return iResult
    End Function

    ''' <summary>
    ''' The StreamWriter path constructor overwrites any existing file and writes UTF-8.
    ''' </summary>
    Public Sub WriteToFile(ByVal sPath As String, ByVal sText As String)
        Dim oStream As StreamWriter
        oStream = New StreamWriter(sPath)
        oStream.Write(sText)
        oStream.Close()
    End Sub

    ''' <summary>
    ''' Inside this class, unqualified Replace calls bind to this method rather than the Visual
    ''' Basic one, so each call also passes its result through OverrideBlank. Example:
    ''' Replace("a&lt;script&gt;x&lt;/script&gt;b", "a", "A") first gives
    ''' "A&lt;script&gt;x&lt;/script&gt;b", and the script block is then removed, returning "Ab".
    ''' Nothing and DBNull return "".
    ''' </summary>
    Public Function Replace(ByVal Search As Object, ByVal SearchFor As String, ByVal ReplaceWith As String) As String
        If Search Is Nothing Then
            Return ""
        End If
        If IsDBNull(Search) Then
            Return ""
        End If
        Return OverrideBlank(Search.ToString.Replace(SearchFor, ReplaceWith))
    End Function

    ''' <summary>
    ''' IsDate accepts Date values and strings parseable in the current culture; anything else,
    ''' including numbers, returns "".
    ''' </summary>
    Public Function ShortDate(ByVal sVal As Object, Optional ByVal FormatString As String = "MM/dd/yyyy") As String
        If IsNothing(sVal) Then
            Return ""
        ElseIf IsDBNull(sVal) Then
            Return ""
        ElseIf IsDate(sVal) Then
            Return Format(CDate(sVal), FormatString)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Server is late-bound, so any object with an HTMLEncode method works, such as
    ''' HttpServerUtility. Encoding runs before the newline replacement, so the inserted &lt;br&gt;
    ''' tags are not themselves encoded.
    ''' </summary>
    Public Function ToHTML(ByVal val As Object, Optional ByVal Server As Object = Nothing) As String
        Dim iResult As String
        iResult = OverrideBlank(val)
        If Not IsNothing(Server) Then
            iResult = Server.HTMLEncode(iResult)
        End If
        Return Replace(iResult, vbCrLf, "<br>")
    End Function

    ''' <summary>
    ''' BuildLink appends this text after "?", so links take the form page?QS=&lt;encrypted
    ''' text&gt;.
    ''' </summary>
    Public Function EncryptQS(ByVal sQueryString As String) As String
        Return "QS=" & Encrypt(sQueryString)
    End Function

    ''' <summary>
    ''' Decrypt passes the same passphrase to the shared Encryptor, so text produced here is read
    ''' back through that method with the same Hex setting.
    ''' </summary>
    Public Function Encrypt(ByVal sVal As String, Optional ByVal Hex As Boolean = True) As String
        If enc Is Nothing Then
            enc = New Encryptor()
        End If
        Return enc.Encrypt(sVal, "ENCRYPTION_PASSPHRASE_PLACEHOLDER", Hex)
    End Function

    Public Function Decrypt(ByVal sVal As String, Optional ByVal Hex As Boolean = True) As String
        If enc Is Nothing Then
            enc = New Encryptor()
        End If
        Return enc.Decrypt(sVal, "ENCRYPTION_PASSPHRASE_PLACEHOLDER", Hex)
    End Function

    ''' <summary>
    ''' An empty or Nothing sQS (Len returns 0 for both) leaves the bare page name. Example:
    ''' BuildLink("Edit.aspx", "id=5", True) returns
    ''' javascript:checkDirty('Edit.aspx?QS=&lt;encrypted&gt;'); where checkDirty must exist in the
    ''' page's script.
    ''' </summary>
    Public Function BuildLink(ByVal sPageName As String, ByVal sQS As String, Optional ByVal AddCheckDirty As Boolean = False) As String
        Dim sLink As String = sPageName
        If Len(sQS) > 0 Then
            sLink = sPageName & "?" & EncryptQS(sQS)
        End If
        If AddCheckDirty Then
            Return "javascript:checkDirty('" & sLink & "');"
        Else
            Return sLink
        End If
    End Function

    ''' <summary>
    ''' Copies the underlying table so that setting RowFilter does not disturb the caller's view. As
    ''' a result, the caller's own filter and sort are not carried over: only sFilter limits the
    ''' rows. Each value goes through the Double overload of OverrideNull, so DBNull counts as 0 and
    ''' values are rounded to two places before summing. Example: 2.346, DBNull and 1.5 total 2.35 +
    ''' 0 + 1.5 = 3.85.
    ''' </summary>
    Public Function TotalField(ByVal sFilter As String, ByVal dv As DataView, ByVal sField As String) As Double
        Dim iTotal As Double
        Dim dRowView As DataRowView
        Dim dvCopy As DataView = dv.Table.Copy.DefaultView
        iTotal = 0
        dvCopy.RowFilter = sFilter
        If dvCopy.Count > 0 Then
            For Each dRowView In dvCopy
                iTotal = iTotal + OverrideNull(dRowView(sField), 0.0)
            Next
        End If
        Return iTotal
    End Function

    ''' <summary>
    ''' Each of the three hex digits is doubled, giving colours such as #33CCFF, one of 4096
    ''' possibilities.
    ''' </summary>
    Public Function RandomWebColor() As String
        Dim sFirst As String = GenerateRandomWebChar()
        Dim sSecond As String = GenerateRandomWebChar()
        Dim sThird As String = GenerateRandomWebChar()
        Return "#" & sFirst & sFirst & sSecond & sSecond & sThird & sThird
    End Function

    ''' <summary>
    ''' A new Random is seeded from the clock on each call. The 12 ms sleep spaces successive calls
    ''' apart, so the three digits are less likely to come from the same seed and repeat.
    ''' </summary>
    Private Function GenerateRandomWebChar() As String
        Dim iSeed As Integer
        Dim result As String
        iSeed = New Random().Next(0, 16)
        System.Threading.Thread.Sleep(12)
        ' Next(0, 16) excludes 16, so every result from 0 to 15 has a case: digits for 0 to 9 and
        ' A to F for 10 to 15.
        Select Case iSeed
            Case 0 To 9
                result = Convert.ToString(iSeed)
            Case 10
                result = "A"
            Case 11
                result = "B"
            Case 12
                result = "C"
            Case 13
                result = "D"
            Case 14
                result = "E"
            Case 15
                result = "F"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Produces year/month/day without zero padding and drops the time, so the 7th of March gives
    ''' year/3/7.
    ''' </summary>
    Public Function getSQLDate(ByVal inDate As Date) As String
        Dim sMonth As String = inDate.Month.ToString
        Dim sDay As String = inDate.Day.ToString
        Dim sYear As String = inDate.Year.ToString
        Return sYear & "/" & sMonth & "/" & sDay
    End Function

    ''' <summary>
    ''' Returns text beginning with a space, such as " OrderDate BETWEEN 'y/m/d' AND 'y/m/d'".
    ''' AddAnd prefixes " AND" so the result can follow an existing condition; FieldName is inserted
    ''' as given.
    ''' </summary>
    Public Function getSQLDateRange(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal FieldName As String, Optional ByVal AddAnd As Boolean = False) As String
        Dim sSQL As String

        Dim xStartDate As String = "'" & getSQLDate(StartDate) & "'"
        Dim xEndDate As String = "'" & getSQLDate(EndDate) & "'"
        sSQL = ""
        If AddAnd Then sSQL = sSQL & " AND"
        sSQL = sSQL & " " & FieldName & " BETWEEN " & xStartDate & " AND " & xEndDate
        Return sSQL
    End Function

    ''' <summary>
    ''' Ranges are inclusive and built from the local clock. The month-first strings such as "1/1/"
    ''' plus the year are parsed by CDate in the current culture.
    ''' </summary>
    Public Sub DateRange(ByVal Range As Range, ByRef StartDate As Date, ByRef EndDate As Date)
        Select Case Range
            Case Range.ThisYear
                ' January 1st plus one year minus one day gives December 31st of the current year.
                StartDate = CDate("1/1/" & Now.Year.ToString)
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)

            Case Range.ThisMonth
                ' The first of the month plus one month minus one day gives the last day; for
                ' April that is 4/1, then 5/1, then 4/30.
                StartDate = CDate(Now.Month & "/1/" & Now.Year)
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)

            Case Range.ThisWeek
                ' Weekday with vbSunday returns 1 for Sunday through 7 for Saturday, so
                ' subtracting (w - 1) days lands on Sunday. Example: a Wednesday has w = 4, moves
                ' back 3 days to Sunday, and the week ends on Saturday.
                StartDate = Today.AddDays(-1 * Weekday(Today, vbSunday) + 1)
                EndDate = StartDate.AddDays(6)

            Case Range.Today
                ' Both ends are the same date at midnight.
                StartDate = Today
                EndDate = Today

            Case Range.LastYear
                StartDate = CDate("1/1/" & Now.Year - 1)
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)

            Case Range.LastMonth
                ' January has no previous month in the same year, so it rolls back to December of
                ' the prior year.
                If Now.Month = 1 Then
                    StartDate = CDate("12/1/" & Now.Year - 1)
                Else
                    StartDate = CDate(Now.Month - 1 & "/1/" & Now.Year)
                End If
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)

            Case Range.LastWeek
                ' -w - 6 equals -(w - 1) - 7, so the result is the Sunday one week before this
                ' week's Sunday. From a Wednesday (w = 4) it moves back 10 days.
                StartDate = Today.AddDays(-1 * Weekday(Today, vbSunday) - 6)
                EndDate = StartDate.AddDays(6)

            Case Range.YearToDate
                ' Year-to-date and month-to-date end at today's date with no time part.
                StartDate = CDate("1/1/" & Now.Year.ToString)
                EndDate = Today

            Case Range.MonthToDate
                StartDate = CDate(Now.Month & "/1/" & Now.Year)
                EndDate = Today
        End Select
    End Sub

    ''' <summary>
    ''' Same ranges as strings, formatted by ToShortDateString in the current culture.
    ''' </summary>
    Public Sub DateRange(ByVal Range As Range, ByRef sStartDate As String, ByRef sEndDate As String)
        Dim Start As Date
        Dim EndDate As Date
        DateRange(Range, Start, EndDate)
        sStartDate = Start.ToShortDateString
        sEndDate = EndDate.ToShortDateString
    End Sub

    ''' <summary>
    ''' Multi-line mode reads the bytes line by line through a StreamReader and joins the lines with
    ''' CRLF, so LF-only input comes out with CRLF endings.
    ''' </summary>
    Public Function ByteString(ByVal Value As Byte(), Optional ByVal MultiLine As Boolean = False) As String
        If MultiLine Then
            Dim ms As New System.IO.MemoryStream(Value)
            Dim sr As New StreamReader(ms)
            Dim sb As New Text.StringBuilder
            Dim sVal As String = ""
            Do
                sVal = sr.ReadLine
                sb.Append(sVal & vbCrLf)
            Loop Until sVal Is Nothing
            sr.Close()
            Return sb.ToString
        Else
            ' Single-line mode decodes the bytes as UTF-8 with their original line endings.
            Return New System.Text.UTF8Encoding().GetString(Value)
        End If
    End Function

    ''' <summary>
    ''' Inverse of the single-line ByteString: encodes the string as UTF-8 bytes.
    ''' </summary>
    Public Function ByteString(ByVal Value As String) As Byte()
        Return New System.Text.UTF8Encoding().GetBytes(Value)
    End Function

    ''' <summary>
    ''' An empty Line leaves BaseString unchanged. An empty base starts without LinePrefix; later
    ''' lines get LinePrefix before Prefix. Example: AppendText("", "- ", "a") gives "- a", and
    ''' AppendText("- a", "- ", "b") then gives "- a&lt;br&gt;- b".
    ''' </summary>
    Public Function AppendText(ByVal BaseString As String, ByVal Prefix As String, ByVal Line As String, Optional ByVal LinePrefix As String = "<br>", Optional ByVal LineEnd As String = "") As String
        If Len(Line) = 0 Then
            Return BaseString
        Else
            If Len(BaseString) > 0 Then
                If Len(Line) > 0 Then
                    BaseString = BaseString & LinePrefix & Prefix & Line & LineEnd
                End If
            Else
                BaseString = Prefix & Line & LineEnd
            End If
            Return BaseString
        End If
    End Function

    ''' <summary>
    ''' Text the Guid constructor rejects, or Nothing, is caught and returns the default Guid value
    ''' rather than throwing.
    ''' </summary>
    Public Function cGUID(ByVal sGUID As String) As Guid
        Try
            Return New Guid(sGUID)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the default hyphenated format in upper case.
    ''' </summary>
    Public Function cGUID(ByVal gGUID As Guid) As String
        Return gGUID.ToString.ToUpper
    End Function

    ''' <summary>
    ''' Nothing gives ""; DBNull's ToString is empty, so DBNull also gives "".
    ''' </summary>
    Public Function cGUID(ByVal gGUID As Object) As String
        If gGUID Is Nothing Then Return ""
        Return gGUID.ToString.ToUpper
    End Function
    ''' <summary>
    ''' Looks up the extension under HKEY_CLASSES_ROOT and reads its "Content Type" value, so the
    ''' result depends on what is registered on the server. A missing extension, key or value, or
    ''' any registry error, gives application/octet-stream. The leading dot is added when absent.
    ''' </summary>
    Public Function MimeType(ByVal Extension As String) As String
        If Extension Is Nothing Then
            Return "application/octet-stream"
        End If
        If Not Extension.StartsWith(".") Then
            Extension = "." & Extension
        End If
        Dim regKey As RegistryKey
        Dim fileType As String
        Try
            regKey = Registry.ClassesRoot.OpenSubKey(Extension, False)
            If regKey Is Nothing Then
                Return "application/octet-stream"
            End If
            fileType = regKey.GetValue("Content Type", "application/octet-stream")
            Return fileType
        Catch
            Return "application/octet-stream"
        End Try
    End Function

    ''' <summary>
    ''' With no As clause, the function returns Object: the prefix followed by a new GUID in its
    ''' default 36-character form.
    ''' </summary>
    Public Function UniqueName(Optional ByVal sPrefix As String = "")
        Return sPrefix & Guid.NewGuid.ToString
    End Function

    ''' <summary>
    ''' Takes the folder as the text before the last backslash; Math.Max turns a missing backslash
    ''' (-1) into 0, so a bare file name yields "" and nothing is created. With BuildPath on, the
    ''' folder is created even when the file itself does not exist. Only backslash separators are
    ''' recognised.
    ''' </summary>
    Public Function FileExists(ByVal sFilePath As String, ByVal BuildPath As Boolean) As Boolean
        Dim fi As FileInfo
        Dim sPath As String
        Dim iPos As Integer
        iPos = sFilePath.LastIndexOf("\")
        sPath = Left(sFilePath, Math.Max(iPos, 0))
        If BuildPath And sPath.Length > 0 Then
            If Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
            End If
        End If
        fi = New FileInfo(sFilePath)
        Return fi.Exists
    End Function

    ''' <summary>
    ''' Pure check with no side effects; a missing file returns False.
    ''' </summary>
    Public Function FileExists(ByVal sFilePath As String) As Boolean
        Dim fi As FileInfo = New FileInfo(sFilePath)
        Return fi.Exists
    End Function

    Public Function FolderExists(ByVal sPath As String) As Boolean
        Return Directory.Exists(sPath)
    End Function

    ''' <summary>
    ''' When BuildPath is set, a failed CreateDirectory returns False instead of throwing.
    ''' </summary>
    Public Function FolderExists(ByVal sPath As String, ByVal BuildPath As Boolean) As Boolean
        If BuildPath Then
            If Directory.Exists(sPath) Then
                Return True
            Else
                Try
                    Directory.CreateDirectory(sPath)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
        Else
            Return FolderExists(sPath)
        End If
    End Function
    ''' <summary>
    ''' A missing folder returns 0 rather than throwing.
    ''' </summary>
    Public Function FolderSize(ByVal path As String) As Long
        If FolderExists(path, False) Then
            Dim di As DirectoryInfo = New DirectoryInfo(path)
            Return FolderSize(di)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Recursively sums file lengths in bytes across all subfolders; exceptions from folders that
    ''' cannot be listed propagate to the caller.
    ''' </summary>
    Public Function FolderSize(ByVal di As DirectoryInfo) As Long
        Dim totSize As Long = 0
        Dim fi As FileInfo
        For Each fi In di.GetFiles()
            totSize += fi.Length
        Next
        Dim dSub As DirectoryInfo
        For Each dSub In di.GetDirectories()
            totSize += FolderSize(dSub)
        Next
        Return totSize
    End Function

    ''' <summary>
    ''' Appends the ending only when it is not already there, so EndsWith("C:\temp") returns
    ''' "C:\temp\". Nothing returns "" rather than the ending alone.
    ''' </summary>
    Public Function EndsWith(ByVal sString As String, Optional ByVal EndingString As String = "\") As String
        Dim sResult As String
        If IsNothing(sString) Then
            Return ""
        End If
        If sString.EndsWith(EndingString) Then
            sResult = sString
        Else
            sResult = sString & EndingString
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' LastIndexOf is 0-based and Mid is 1-based, so iPos + 2 starts just after the backslash.
    ''' Example: "C:\a\b.txt" has its last backslash at index 4, and Mid from position 6 returns
    ''' "b.txt".
    ''' </summary>
    Public Function FileName(ByVal FullName As String) As String
        Dim iPos As Integer
        Dim sResult As String
        iPos = FullName.LastIndexOf("\")
        If iPos = -1 Then
            sResult = FullName
        Else
            sResult = Mid(FullName, iPos + 2)
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' The parameter is untyped, so it arrives as Object and LastIndexOf is late-bound. The
    ''' extension is returned without its dot and taken from the last dot anywhere in the string,
    ''' folder parts included: "a.tar.gz" gives "gz", and a trailing dot gives "".
    ''' </summary>
    Public Function FileExtension(ByVal FullName) As String
        Dim iPos As Integer
        Dim sResult As String
        If FullName Is Nothing Then Return ""
        If IsDBNull(FullName) Then Return ""
        If Len(FullName) = 0 Then Return ""
        iPos = FullName.LastIndexOf(".")
        If iPos = -1 Then
            sResult = ""
        Else
            sResult = Mid(FullName, iPos + 2)
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Both Nothing and values whose text is empty, such as "" or DBNull, become DBNull.Value;
    ''' anything else is returned unchanged.
    ''' </summary>
    Public Function DBValue(ByVal oValue As Object) As Object
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        Return oValue
    End Function

    ''' <summary>
    ''' AltNullVal is a sentinel that also maps to DBNull; DBValue(-1, -1) returns DBNull.Value. The
    ''' comparison is late-bound, so a non-numeric string raises a cast exception there.
    ''' </summary>
    Public Function DBValue(ByVal oValue As Object, ByVal AltNullVal As Long) As Object
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        If oValue = AltNullVal Then Return DBNull.Value
        Return oValue
    End Function

    ''' <summary>
    ''' For Long input, only a match with NullEquivalent returns DBNull; DBValue(0, 0) gives
    ''' DBNull.Value and any other number comes back boxed.
    ''' </summary>
    Public Function DBValue(ByVal oValue As Long, ByVal NullEquivalent As Long) As Object
        If IsNothing(oValue) Then Return DBNull.Value
        If Len(oValue.ToString) = 0 Then Return DBNull.Value
        If oValue = NullEquivalent Then Return DBNull.Value
        Return oValue
    End Function

    ''' <summary>
    ''' Anything IsDate rejects, including Nothing and DBNull, becomes DBNull.Value.
    ''' </summary>
    Public Function DBDateValue(ByVal value As Object) As Object
        If IsDate(value) Then
            Return value
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' IsNumeric treats Boolean values as numeric, so they pass the check and map True to 1 and
    ''' False to 0. Other numerics go through OverrideNull as Long, which rounds them: "2.6" gives
    ''' 3. A result beyond the Int16 range fails in the final conversion. Non-numeric text and
    ''' blanks give 0.
    ''' </summary>
    Public Function DBBoolValue(ByVal value As Object) As Int16
        If IsNothing(value) Then Return 0
        If Len(value.ToString) = 0 Then Return 0
        If Not IsNumeric(value) Then Return 0
        If TypeOf (value) Is Boolean Then
            If value = True Then
                Return 1
            Else
                Return 0
            End If
        Else
            Return OverrideNull(value, 0)
        End If
    End Function

    ''' <summary>
    ''' Builds literal text for SQL assembled by concatenation. Numeric values are returned
    ''' unquoted, and other text is quoted after DBSafe. Example: SQLValue("O'Neil", -1) returns
    ''' 'O''Neil'. The sentinel comparison is late-bound, as in DBValue.
    ''' </summary>
    Public Function SQLValue(ByVal oValue As Object, ByVal NullEquivalent As Long) As String
        If IsNothing(oValue) Then Return "NULL"
        If Len(oValue.ToString) = 0 Then Return "NULL"
        If oValue = NullEquivalent Then Return "NULL"
        If IsNumeric(oValue) Then Return oValue.ToString
        Return "'" & _
            DBSafe(oValue.ToString) & "'"
    End Function

    ''' <summary>
    ''' Only "true" and "yes" in any case give "1"; everything else, including "1", gives "0". A
    ''' Boolean True passes because its ToString is "True".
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
    ''' IsNumeric accepts numeric strings, so "12" is returned unquoted as 12.
    ''' </summary>
    Public Function SQLValue(ByVal oValue As Object) As String
        If IsNothing(oValue) Then Return "NULL"
        If Len(oValue.ToString) = 0 Then Return "NULL"
        If IsNumeric(oValue) Then Return oValue.ToString
        Return "'" & _
            DBSafe(oValue.ToString) & "'"
    End Function

    ''' <summary>
    ''' Only doubles single quotes, skipping DBSafe's other rewrites, although the class Replace
    ''' still removes script blocks. By default even numbers are quoted ('12'); passing
    ''' bForceToString as False leaves numeric values unquoted.
    ''' </summary>
    Public Function SQLValueSafe(ByVal oValue As Object, Optional ByVal bForceToString As Boolean = True) As String
        Dim sParam As String
        If IsNothing(oValue) Then Return "NULL"
        If Len(oValue.ToString) = 0 Then Return "NULL"
        If IsNumeric(oValue) And Not bForceToString Then Return oValue.ToString
        sParam = oValue.ToString
        sParam = Replace(sParam, "'", "''")
        Return "'" & sParam & "'"
    End Function

    ''' <summary>
    ''' Whitespace-only strings count as missing, as do Nothing and DBNull.
    ''' </summary>
    Public Function ValueExists(ByVal sValue As Object) As Boolean
        If IsNothing(sValue) Then Return False
        If DBNull.Value.Equals(sValue) Then Return False
        If Len(sValue.ToString.Trim) = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The "Encrypt" setting goes through the Boolean overload of OverrideBlank, so only "true" or
    ''' "false" in any case is read; any other text, such as "1", means the connection string is
    ''' used as stored.
    ''' </summary>
    Public Function GetConnectionString() As String
        If OverrideBlank(GetAppSetting("Encrypt"), False) Then
            Return Decrypt(OverrideBlank(GetAppSetting("ConnectionString")))
        Else
            Return OverrideBlank(GetAppSetting("ConnectionString"))
        End If

    End Function

    ''' <summary>
    ''' A value in Application state takes precedence over the appSettings entry. A key missing from
    ''' configuration makes AppSettingsReader throw, which gives "". The outer Catch also returns ""
    ''' when there is no current HttpContext.
    ''' </summary>
    Public Function GetAppSetting(ByVal sKey As String) As String
        Try
            If HttpContext.Current.Application(sKey) Is Nothing Then
                Dim AppSettings As New System.Configuration.AppSettingsReader
                Dim sVar As String
                Try
                    sVar = AppSettings.GetValue(sKey, GetType(System.String))
                Catch
                    Return ""
                End Try
                Return sVar
            Else
                Return HttpContext.Current.Application(sKey)
            End If
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only Nothing gives 0; any other value, even "" or "off", gives 1.
    ''' </summary>
    Public Function CheckBoxDBVal(ByVal chkBox As Object) As Integer
        If IsNothing(chkBox) Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Boolean form of CheckBoxDBVal: True for any non-Nothing value.
    ''' </summary>
    Public Function CheckBoxBoolVal(ByVal chkBox As Object) As Boolean
        If IsNothing(chkBox) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Any non-zero numeric value is True. Non-numeric text, Nothing and DBNull are False.
    ''' </summary>
    Public Function DBBool(ByVal Val As Object) As Boolean
        If Val Is Nothing Then Return False
        If IsDBNull(Val) Then Return False
        If Not IsNumeric(Val) Then Return False
        If Val = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the attribute word "Checked" when the trimmed value equals CompareValue, which
    ''' defaults to "1"; otherwise it returns "".
    ''' </summary>
    Public Function SetChecked(ByVal val As String, Optional ByVal CompareValue As String = "1") As String
        If val Is Nothing Then Return ""
        If val.Trim = CompareValue Then
            Return "Checked"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' A missing list, a missing key or a stored Nothing all give ""; other values are converted to
    ''' String late-bound.
    ''' </summary>
    Public Function ListValue(ByVal oList As Hashtable, ByVal sKey As String) As String
        If oList Is Nothing Then
            Return ""
        End If
        If oList(sKey) Is Nothing Then
            Return ""
        Else
            Return oList(sKey)
        End If
    End Function

    ''' <summary>
    ''' SortedList's indexer returns Nothing for an absent key, so missing keys give "" just as in
    ''' the Hashtable version.
    ''' </summary>
    Public Function ListValue(ByVal oList As SortedList, ByVal sKey As String) As String
        If oList Is Nothing Then
            Return ""
        End If
        If oList(sKey) Is Nothing Then
            Return ""
        Else
            Return oList(sKey)
        End If
    End Function

    ''' <summary>
    ''' Joins date parts without zero padding, so month 3 and day 7 contribute "37". With
    ''' InstallLocation "DEVELOPMENT" in any case, hour, minute and second are added and the string
    ''' changes every second; elsewhere it changes once a day.
    ''' </summary>
    Public Function GetFlashVersion() As String
        Dim iLoc As String
        Dim dtNow As DateTime
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sHour As String
        Dim sMinute As String
        Dim sSecond As String
        iLoc = GetAppSetting("InstallLocation")
        dtNow = Now()
        Select Case UCase(iLoc)
            Case "DEVELOPMENT"
                sYear = DatePart(DateInterval.Year, dtNow)
                sMonth = DatePart(DateInterval.Month, dtNow)
                sDay = DatePart(DateInterval.Day, dtNow)
                sHour = DatePart(DateInterval.Hour, dtNow)
                sMinute = DatePart(DateInterval.Minute, dtNow)
                sSecond = DatePart(DateInterval.Second, dtNow)
                Return Format(sYear & sMonth & sDay & sHour & sMinute & sSecond, "")
            Case Else
                sYear = DatePart(DateInterval.Year, dtNow)
                sMonth = DatePart(DateInterval.Month, dtNow)
                sDay = DatePart(DateInterval.Day, dtNow)
                Return Format(sYear & sMonth & sDay, "")
        End Select
    End Function

    ''' <summary>
    ''' Needs a current request; outside one, HttpContext.Current is Nothing.
    ''' </summary>
    Public Function MapPath(ByVal path As String) As String
        Return HttpContext.Current.Server.MapPath(path)
    End Function

    ''' <summary>
    ''' Converts only the listed upper-case, double-quoted font SIZE attributes into inline point
    ''' sizes; other values and spellings pass through. The closing quote in each pattern keeps
    ''' SIZE="8" from matching inside SIZE="18", so the order of these lines does not matter.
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

    ''' <summary>
    ''' Split keeps empty entries, so "a||b" yields three items with "" in the middle.
    ''' </summary>
    Public Function quickArrayList(ByVal list As String, Optional ByVal delimiter As Char = "|"c) As ArrayList
        Dim arrL = list.Split(delimiter)
        Dim arrLst As New ArrayList
        For Each s As String In arrL
            arrLst.Add(s)
        Next
        Return arrLst
    End Function

    ''' <summary>
    ''' Flattens the arrays in argument order into one Object array, skipping Nothing arguments.
    ''' </summary>
    Public Function concatArrays(ParamArray arr() As Array) As Array
        Dim al As New ArrayList
        For Each item In arr
            If Not item Is Nothing Then al.AddRange(item)
        Next
        Return al.ToArray
    End Function

    ''' <summary>
    ''' DBNull becomes ""; other values go to OverrideBlank, which also maps Nothing to "" and
    ''' removes script blocks.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object) As String
        If IsDBNull(oValue) Then
            Return ""
        Else
            Return OverrideBlank(oValue)
        End If
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As String) As String
        If IsDBNull(oValue) Then
            Return oOverride
        Else
            Return OverrideBlank(oValue, oOverride)
        End If
    End Function

    ''' <summary>
    ''' Non-DBNull values are parsed, checked and rounded by OverrideBlank to RoundTo places, two by
    ''' default.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Double, Optional RoundTo As Int16 = 2) As Double
        If IsDBNull(oValue) Then
            Return oOverride
        Else
            Return OverrideBlank(oValue, oOverride, , RoundTo)
        End If
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Long) As Long
        If IsDBNull(oValue) Then
            Return oOverride
        Else
            Return OverrideBlank(oValue, oOverride)
        End If
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Date) As Date
        If IsDBNull(oValue) Then
            Return oOverride
        Else
            Return OverrideBlank(oValue, oOverride)
        End If
    End Function

    ''' <summary>
    ''' This overload catches override types that match none above, such as Boolean from BoolToDB.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Object) As Object
        If IsDBNull(oValue) Then
            Return oOverride
        Else
            Return OverrideBlank(oValue, oOverride)
        End If
    End Function

    ''' <summary>
    ''' Script removal runs only when "script" appears anywhere, in any case. The first two patterns
    ''' rewrite opening and closing tags with attributes or spaces into plain &lt;script&gt; and
    ''' &lt;/script&gt;, so the third can match. Example: "a&lt;SCRIPT type=x&gt;b&lt;/ script
    ''' &gt;c" becomes "ac". The greedy .* removes everything from the first opening tag to the last
    ''' closing tag on a line.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String) As String
        If IsNothing(sValue) Then Return sOverride
        Dim sString As String
        sString = sValue.ToString
        If Len(sString) = 0 Then Return sOverride
        If sString.ToLower.Contains("script") Then
            sString = Regex.Replace(sString, "<( )*script([^>])*>", "<script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            sString = Regex.Replace(sString, "(<( )*(/)( )*script( )*>)", "</script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            sString = Regex.Replace(sString, "(<script>).*(</script>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If
        Return sString
    End Function

    ''' <summary>
    ''' Text forms of NaN and infinity are rejected explicitly, and values above eighteen nines
    ''' return the override. CLng rounds halves to even, so "2.5" gives 2 and "3.5" gives 4.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Long, Optional ByVal sErrMsg As String = "") As Long
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If Not IsNumeric(sValue) Or CStr(sValue).ToUpper = "NAN" Or CStr(sValue).ToUpper = "INFINITY" Or CStr(sValue).ToUpper = "-INFINITY" Then
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
        If CLng(sValue) > 999999999999999999 Then
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
        Return CLng(sValue)
    End Function

    ''' <summary>
    ''' Same checks as the Long version, then rounds through this class's Round; "12.3456" with the
    ''' default two places becomes 12.35.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Double, Optional ByVal sErrMsg As String = "", Optional ByVal RoundTo As Int16 = 2) As Double
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If Not IsNumeric(sValue) Or CStr(sValue).ToUpper = "NAN" Or CStr(sValue).ToUpper = "INFINITY" Or CStr(sValue).ToUpper = "-INFINITY" Then
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
        If CDbl(sValue) > 999999999999999999 Then
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
        Return Round(CDbl(sValue), RoundTo)
    End Function

    ''' <summary>
    ''' Scales by 10^roundTo, adds 0.5, floors, and restores the sign. Positive halves round up (2.5
    ''' gives 3 at zero places). For negatives, the floor is taken before the sign is applied, so
    ''' -2.5 gives -2 while -2.6 gives -3.
    ''' </summary>
    Public Function Round(ByVal num As Double, ByVal roundTo As Short) As Double
        Dim p As Double
        p = num * (10 ^ roundTo)
        p = Math.Sign(p) * Math.Abs(Math.Floor(p + 0.5))
        Return p / (10 ^ roundTo)
    End Function

    ''' <summary>
    ''' IsDate and CDate both use the current culture, so the same text can give different dates on
    ''' servers with different settings.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Date, Optional ByVal sErrMsg As String = "") As Date
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If Not IsDate(sValue) Then
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
        Return CDate(sValue)
    End Function

    ''' <summary>
    ''' Only "true" or "false" in any case converts; "1", "yes" and other text return the override.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Boolean, Optional ByVal sErrMsg As String = "") As Boolean
        If IsNothing(sValue) Then Return sOverride
        If sValue.ToString.Length = 0 Then Return sOverride
        If UCase(sValue.ToString) = "TRUE" Or UCase(sValue.ToString) = "FALSE" Then
            Return CBool(sValue)
        Else
            If sErrMsg.Length > 0 Then
            End If
            Return sOverride
        End If
    End Function

    ''' <summary>
    ''' One-argument form: Nothing and empty text give "", and script blocks are removed.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object) As String
        Return OverrideBlank(sValue, "")
    End Function

    ''' <summary>
    ''' NodeName is an XPath relative to Node; when it finds nothing, a child element with that name
    ''' is appended, so a new node needs a plain element name. CDATA mode on an existing node calls
    ''' RemoveAll, which drops its attributes as well as its children. Text mode sets InnerText,
    ''' which escapes markup. A match that is not an element fails the final CType.
    ''' </summary>
    Public Function XMLSetNodeValue(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal NodeName As String, ByVal Value As String, Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim vNode As XmlNode
        Dim vCDATA As XmlCDataSection
        vNode = Node.SelectSingleNode(NodeName)
        If IsNothing(vNode) Then
            vNode = XMLAppendChild(Doc, Node, NodeName, Value, CDATA)
        Else
            If CDATA Then
                vCDATA = Doc.CreateCDataSection(Value)
                vNode.RemoveAll()
                vNode.AppendChild(vCDATA)
            Else
                vNode.InnerText = Value
            End If
        End If
        Return CType(vNode, XmlElement)
    End Function

    ''' <summary>
    ''' InnerXml parses Value as markup, so malformed text raises an XmlException. New nodes go
    ''' through XMLAppendChildXML with ForceNew on.
    ''' </summary>
    Public Function XMLSetNodeXML(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal NodeName As String, ByVal Value As String) As XmlElement
        Dim vNode As XmlNode
        vNode = Node.SelectSingleNode(NodeName)
        If IsNothing(vNode) Then
            vNode = XMLAppendChildXML(Doc, Node, NodeName, Value)
        Else
            vNode.InnerXml = Value
        End If
        Return CType(vNode, XmlElement)
    End Function

    ''' <summary>
    ''' SetNamedItem replaces an existing attribute of the same name, so this both adds and updates.
    ''' </summary>
    Public Sub XMLSetAttrValue(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal Attribute As String, ByVal Value As String)
        Dim v As XmlAttribute
        v = Doc.CreateAttribute(Attribute)
        v.Value = Value
        Node.Attributes.SetNamedItem(v)
    End Sub

    ''' <summary>
    ''' Always appends a new element, even when one with the same name exists; InnerText escapes
    ''' characters such as &lt; and &amp;.
    ''' </summary>
    Public Function XMLAppendChild(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, Optional ByVal Value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim xNode As XmlElement
        Dim vCDATA As XmlCDataSection
        xNode = doc.CreateElement(ChildName)
        If CDATA Then
            vCDATA = doc.CreateCDataSection(Value)
            xNode.AppendChild(vCDATA)
        Else
            xNode.InnerText = Value
        End If
        Node.AppendChild(xNode)
        Return xNode
    End Function
    'New XML Append Function 4/5/2011  had to
    Public Function XMLAppendChild(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, ByVal Prefix As String, ByVal NamespaceURI As String, Optional ByVal Value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim xNode As XmlElement
        Dim vCDATA As XmlCDataSection
        xNode = doc.CreateElement(Prefix, ChildName, NamespaceURI)
        If CDATA Then
            vCDATA = doc.CreateCDataSection(Value)
            xNode.AppendChild(vCDATA)
        Else
            xNode.InnerText = Value
        End If
        Node.AppendChild(xNode)
        Return xNode
    End Function
    ''' <summary>
    ''' Three paths. ForceNew always appends a new element. With ForceNew off, the first matching
    ''' child is reused and Value is added after its existing content. An empty ChildName appends
    ''' Value directly under Node. TryCast returns Nothing when the target is not an element, for
    ''' example a document node.
    ''' </summary>
    Public Function XMLAppendChildXML(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, ByVal Value As String, Optional ByVal ForceNew As Boolean = True) As XmlElement
        Dim xNode As XmlElement
        Dim xNodeRef As XmlNode
        Dim xFrag As XmlDocumentFragment
        If ChildName.Length > 0 Then
            If ForceNew Then
                xNode = doc.CreateElement(ChildName)
                xNode.InnerXml = Value
                Node.AppendChild(xNode)
                Return xNode
            Else
                xNodeRef = Node.SelectSingleNode(ChildName)
                If IsNothing(xNodeRef) Then
                    xNode = doc.CreateElement(ChildName)
                    xNode.InnerXml = Value
                    Node.AppendChild(xNode)
                    Return xNode
                Else
                    ' A fragment lets Value hold several sibling elements or mixed text rather
                    ' than a single root.
                    xFrag = doc.CreateDocumentFragment
                    xFrag.InnerXml = Value
                    xNodeRef.AppendChild(xFrag)
                    Return TryCast(xNodeRef, XmlElement)
                End If
            End If
        Else
            xFrag = doc.CreateDocumentFragment
            xFrag.InnerXml = Value
            Node.AppendChild(xFrag)
            Return TryCast(Node, XmlElement)
        End If
    End Function

    ''' <summary>
    ''' Returns the concatenated text of the first match and its descendants; no match, or a Nothing
    ''' element, gives "".
    ''' </summary>
    Public Function XMLGetNodeValue(ByVal xNode As XmlElement, ByVal sNodeName As String) As String
        If xNode Is Nothing Then Return ""
        Dim xValue As XmlNode
        If xNode.SelectSingleNode(sNodeName) IsNot Nothing Then
            xValue = xNode.SelectSingleNode(sNodeName)
            If xValue Is Nothing Then
                Return ""
            Else
                Return xValue.InnerText
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' An attribute that is absent gives "" rather than Nothing.
    ''' </summary>
    Public Function XMLGetAttrValue(ByVal xElement As XmlElement, ByVal AttributeValue As String) As String
        Dim xNVal As XmlNode
        xNVal = xElement.Attributes.GetNamedItem(AttributeValue)
        If xNVal Is Nothing Then
            Return ""
        Else
            Return xNVal.Value
        End If
    End Function

    ''' <summary>
    ''' CChar keeps only the first character of Delimiter. Items are not trimmed, so "a, b" gives
    ''' the keys "a" and " b"; duplicates are stored once, with each item as both key and value. An
    ''' empty list gives one key, "".
    ''' </summary>
    Public Function DelimitedListToHashTable(ByVal List As String, Optional ByVal Delimiter As String = ",") As Hashtable
        Dim s() As String
        Dim i As Int32
        s = List.Split(CChar(Delimiter))
        Dim oTable As New Hashtable
        For i = 0 To s.Length - 1
            If Not oTable.ContainsKey(s(i)) Then
                oTable.Add(s(i), s(i))
            End If
        Next
        Return oTable
    End Function

    ''' <summary>
    ''' OverrideBlank first turns Nothing into "" and removes script blocks, so the scrub below
    ''' always receives a string.
    ''' </summary>
    Public Function DBSafe(ByVal sParam As String) As String
        sParam = OverrideBlank(sParam)
        If sParam.Length > 0 Then
            ' Replace comments used in SQL reg exp ie. -- , ;
            sParam = scrubFreeSQLParameter(sParam)
        End If
        Return sParam
    End Function

    ''' <summary>
    ''' The parameter is untyped and arrives as Object; DBNull is returned as is. The flag is
    ''' computed from the original text, before the rewrites below remove the characters it tests
    ''' for. Example: "50%; drop table" sets the flag through the semicolon. It becomes "50[%] drop
    ''' table" after the percent and semicolon steps, and then "50[%] &amp;nbsp;drop&amp;nbsp;table"
    ''' after the keyword step.
    ''' </summary>
    Public Function scrubFreeSQLParameter(ByVal strValue) As String
        If IsDBNull(strValue) = False Then

            Dim bPotentialSQLInjection As Boolean = False

            If strValue.ToString().Contains("'") Or strValue.ToString.Contains("--") Or strValue.ToString.Contains(";") Or strValue.ToString.Contains("#") Then
                bPotentialSQLInjection = True
            End If

            ' Backslash-quote forms are removed before quotes are doubled, so \' does not turn
            ' into \''. The percent sign is bracketed so a LIKE pattern treats it literally, and #
            ' becomes two single quotes.
            strValue = Replace(strValue, "\''", "")
            strValue = Replace(strValue, "\'", "")
            strValue = Replace(strValue, "'", "''")
            strValue = Replace(strValue, "%", "[%]")

            strValue = Replace(strValue, "--", "")
            strValue = Replace(strValue, ";", "")
            strValue = Replace(strValue, "#", "''")

            ' Keywords are rewritten only when the flag is set, and only when followed by a space.
            If bPotentialSQLInjection = True Then
                strValue = Regex.Replace(strValue, "xp_ ", "&nbsp;xp_&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "update ", "&nbsp;update&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "insert ", "&nbsp;insert&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "drop ", "&nbsp;drop&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "alter ", "&nbsp;alter&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "create ", "&nbsp;create&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "rename ", "&nbsp;rename&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "delete ", "&nbsp;delete&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "replace ", "&nbsp;replace&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "declare ", "&nbsp;declare&nbsp;", RegexOptions.IgnoreCase)
            End If
            Return strValue

        Else
            Return strValue

        End If
    End Function

    ''' <summary>
    ''' Newlines are collapsed to spaces first so that the single-line greedy patterns below can
    ''' span whole head, script and style blocks. Block tags then become tabs or line breaks, all
    ''' remaining tags are removed, and entities are decoded. Any SystemException, including a
    ''' Nothing source, returns "".
    ''' </summary>
    Public Function StripHTML(ByVal source As String, Optional ByVal trimResult As Boolean = False) As String
        Try

            Dim result As String

            ' Remove HTML Development formatting
            ' Replace line breaks with space
            ' because browsers inserts space
            result = source.Replace(vbCr, " ")
            ' Replace line breaks with space
            ' because browsers inserts space
            result = result.Replace(vbLf, " ")
            ' Remove step-formatting
            result = result.Replace(vbTab, String.Empty)
            ' Remove repeating spaces because browsers ignore them
            result = Regex.Replace(result, "( )+", " ")

            ' Remove the header (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*head([^>])*>", "<head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*head( )*>)", "</head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The greedy .* removes everything from the first <head> to the last </head>; the
            ' script and style steps below work the same way.
            result = Regex.Replace(result, "(<head>).*(</head>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' remove all scripts (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*script([^>])*>", "<script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*script( )*>)", "</script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<script>).*(</script>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' remove all styles (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*style([^>])*>", "<style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*style( )*>)", "</style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<style>).*(</style>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            'insert tabs in spaces of <td> tags
            result = Regex.Replace(result, "<( )*td([^>])*>", vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' insert line breaks in places of <BR> and <LI> tags
            result = Regex.Replace(result, "<( )*br( )*>", vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' These patterns match only bare tags, optionally spaced; a <br/> or a tag with
            ' attributes is left for the general tag removal below.
            result = Regex.Replace(result, "<( )*li( )*>", vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' insert line paragraphs (double line breaks) in place
            ' if <P>, <DIV> and <TR> tags
            result = Regex.Replace(result, "<( )*div([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "<( )*tr([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "<( )*p([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Remove remaining tags like <a>, links, images,
            ' comments etc - anything that's enclosed inside < >
            result = Regex.Replace(result, "<[^>]*>", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' replace special characters:
            result = Regex.Replace(result, " ", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            result = Regex.Replace(result, "&bull;", " * ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&lsaquo;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&rsaquo;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&trade;", "(tm)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&frasl;", "/", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Entities are decoded only after all tags are removed, so decoded angle brackets stay
            ' in the output as text.
            result = Regex.Replace(result, "&lt;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&gt;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&copy;", "(c)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&reg;", "(r)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)


            ' Remove all others.
            result = Regex.Replace(result, "&(.{2,6});", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If trimResult = True Then
                result = result.Trim()
            End If

            Return result

        Catch ex As SystemException
            Return ""
        End Try
    End Function

    Public Function MS_HTTPPost(ByVal server As String, ByVal body As String, Optional ByVal page As String = "/services/utilities.aspx", Optional ByVal Port As Int16 = 80, Optional ByVal UseSSL As Boolean = False) As String
        Dim sReturn As String
        Dim strPort As String = ""
        Dim strProtocol As String
        If UseSSL Then
            strProtocol = "https://"
        Else
            strProtocol = "http://"
        End If
        If Port <> 80 Then
            strPort = ":" & Port.ToString
        End If

        sReturn = httpPostXML(strProtocol & server & strPort & page, body)
        Return sReturn
    End Function

    ''' <summary>
    ''' contentType holds pipe-separated types, and only the first is sent. ContentLength is the
    ''' UTF-8 byte count, not the character count. Timeout is in milliseconds; the default of 180000
    ''' is three minutes. Every failure returns "", including connection errors, timeouts and error
    ''' statuses, which GetResponse raises as WebException. A GET request with a body also returns
    ''' "", because GetRequestStream throws for GET.
    ''' </summary>
    Public Function httpPostXML(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST", Optional ByVal contentType As String = "application/x-www-form-urlencoded|application/xml") As String
        Dim parsedContentType As New System.Collections.Specialized.NameValueCollection
        Dim encoder As New System.Text.UTF8Encoding


        Try
            ' Both settings are global to the AppDomain, so each call changes them for every later
            ' request in the process, not just this one.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf certPolicy.CheckValidationResult)

            'Process the POST
            Dim request As HttpWebRequest = CType(WebRequest.Create(endPoint), HttpWebRequest)
            Dim bytes() As Byte = encoder.GetBytes(postData)
            request.ContentType = contentType.Split("|"c)(0)
            request.ContentLength = bytes.Length
            request.Method = postType
            request.Timeout = CInt(timeout)
            Using requestStream = request.GetRequestStream
                requestStream.Write(bytes, 0, bytes.Length)
            End Using

            Using response = request.GetResponse
                Using sr As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    Return sr.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when SslPolicyErrors is None. A name mismatch, a chain error or a missing
    ''' certificate therefore fails the handshake, and httpPostXML returns "".
    ''' </summary>
    Public Class CertAllPolicy
        Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean

            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function
    End Class

End Class
