Imports System
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.UI

Imports ChilkatDotNet45
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions

Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Collections.Generic
Imports System.Collections
Imports System.DirectoryServices


Partial Public Class Utilities

    Public Sub EmailError(ByVal sSubject As String, ByVal sMessage As String)

        Dim s As New SMTP(0)
        Dim sBody As String


        ' Reports go out only when the SendErrorReports setting yields a non-empty value.
        If OverrideBlank(GetAppSetting("SendErrorReports")).Length = 0 Then Exit Sub


        sBody = sMessage & vbCrLf
        sBody &= GetAppSetting("InstallLocation") & vbCrLf
        ' This needs a current HTTP request; outside one HttpContext.Current is Nothing and this
        ' line throws.
        sBody &= HttpContext.Current.Request.CurrentExecutionFilePath

        With s
            .AddTo("systemerrors@mailhost.example", "")
            .From = "system@mailhost.example"
            .Subject = sSubject
            .Body = sBody
            .SendMail("", "", 0, False, 0, True, True)
        End With
        s = Nothing


    End Sub

    Public Sub WriteToFile(sPath As String, sText As String)
        ' An existing file at sPath is overwritten.
        Dim sw As New IO.StreamWriter(sPath)
        sw.Write(sText)
        sw.Close()
    End Sub

    Public Function Replace(Search As Object, SearchFor As String, ReplaceWith As String) As String
        If Search Is Nothing Then Return "" ' Make sure it isn't empty/nothing
        If IsDBNull(Search) Then Return "" ' Make sure it isn't DBNull
        ' This is an overload of the 'Replace' method for complete, case-sensitive replacements.
        Return OverrideBlank(Search.ToString.Replace(SearchFor, ReplaceWith))
    End Function

    ''' <summary>
    ''' With CaseInsensitive False this is the same as the three-argument overload; Nothing and
    ''' DBNull give "" either way.
    ''' </summary>
    Public Function Replace(Search As Object, SearchFor As String, ReplaceWith As String, CaseInsensitive As Boolean) As String
        If Not CaseInsensitive Then
            Return Replace(Search, SearchFor, ReplaceWith) ' Call the case-sensitive function.
        Else
            If Search Is Nothing Then Return "" ' Make sure it isn't empty/nothing
            If IsDBNull(Search) Then Return "" ' Make sure it isn't DBNull
            ' Now perform the case-insensitive replacement.
            Dim Source As String = Search.ToString() ' Set a string to our source string. This isn't entirely neccessary, you could modify 'Search' instead if you'd like.
            Dim Builder As New StringBuilder ' Case-insensitive replacement requires the StringBuilder in System.Text. Make a new instance of it.
            Dim CurrentIndex As Integer = 0 ' We want to index our current location.
            Dim LastIndex As Integer = 0
            Dim NextIndex As Integer

            NextIndex = Source.IndexOf(SearchFor, StringComparison.CurrentCultureIgnoreCase) ' Make 'NextIndex' the next index of the 'SearchFor'. 'StringComparison.CurrentCultureIgnoreCase' here specifies case-insensitive searching.
            While NextIndex <> -1 ' We want to keep going until no more 'SearchFor's can be found.
                Builder.Append(Source.Substring(LastIndex, NextIndex - LastIndex)) ' Append the part of the source string between 'LastIndex' and the beginning of the next occurence of 'SearchFor'.
                Builder.Append(ReplaceWith) ' Append the 'ReplaceWith', as we're no longer with the case with incorrect case.
                NextIndex = NextIndex + SearchFor.Length ' Make 'NextIndex' the end of the last occurence of 'SearchFor'.
                LastIndex = NextIndex ' Make 'LastIndex' 'NextIndex', so that we can later append the text between this occurence and the next occurence.
                NextIndex = Source.IndexOf(SearchFor, NextIndex, StringComparison.CurrentCultureIgnoreCase) ' Find the next occurence.
            End While
            Builder.Append(Source.Substring(LastIndex)) ' Append the last part of the source string that is after the last occurence of 'SearchFor'.
            Return Builder.ToString() ' Make the 'Replace' return a string of the StringBuilder with all the appended data.
        End If
    End Function

    Public Function RenderControl(ByVal control As System.Web.UI.Control) As String
        Dim builder As StringBuilder = New StringBuilder(1024)
        Dim writer As HtmlTextWriter = New HtmlTextWriter(New StringWriter(builder))
        control.RenderControl(writer)
        Return builder.ToString()
    End Function
    Public Function RenderControl(ByVal control As System.Web.UI.TemplateControl) As String
        Dim builder As StringBuilder = New StringBuilder(1024)
        Dim writer As HtmlTextWriter = New HtmlTextWriter(New StringWriter(builder))
        control.RenderControl(writer)
        Return builder.ToString()
    End Function

    Public Function RenderPage(ByVal pageLocation As String) As String
        Dim hContext As HttpContext = HttpContext.Current 'Save our current context

        ' Requests under /api/ get the page over HTTP from PublicSiteAddress; other requests run
        ' the page in-process with Server.Execute.
        If hContext.Request.FilePath.Contains("/api/") Then

            If GetAppSetting("InstallLocation").ToLower = "development" Then
                ' In development the "../../" is removed so the relative page path joins onto the
                ' site address.
                pageLocation = pageLocation.Replace("../../", "")
            End If

            Dim fullPhysicalPath As String = EndsWith(OverrideBlank(GetAppSetting("PublicSiteAddress")), "/") & pageLocation
            Return RenderPageFromDifferentDomain(fullPhysicalPath)

        Else

            Dim builder As StringBuilder = New StringBuilder(1024)
            Dim writer As HtmlTextWriter = New HtmlTextWriter(New StringWriter(builder))

            hContext.Server.Execute(pageLocation, writer)
            Return builder.ToString()

        End If


    End Function

    Public Function RenderPageFromDifferentDomain(ByVal url As String) As String


        Try


            ' This setting is process-wide and affects every later outgoing request in the
            ' application, not just this one.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12
            ' Create a request for the URL.   
            Dim request As WebRequest = WebRequest.Create(url)
            ' Get the response.  
            Using response As WebResponse = request.GetResponse()
            ' Get the stream containing content returned by the server.  
            Dim dataStream As Stream = response.GetResponseStream()
            ' Open the stream using a StreamReader for easy access.  
            Using reader As New StreamReader(dataStream)
            ' Read the content.  
            Dim result As New StringBuilder()
            Dim currentLine As String
            Do
                ' ReadLine drops line breaks, so the returned HTML is joined into one line.
                currentLine = reader.ReadLine()
                If currentLine IsNot Nothing Then
                    result.Append(currentLine)
                End If
            Loop While currentLine IsNot Nothing
            ' Cleanup the streams and the response.  
            reader.Close()
            Return result.ToString()
            End Using
            End Using

        Catch ex As System.Net.WebException

            ' A failed request still returns text, an HTML message holding the server's response
            ' and the error message in encrypted form, instead of throwing; other exception types
            ' are not caught here.
            Dim sErr As String = "There was an error generating the body of this email. In order to clear up this error, please send this message and the URL below to support@mailhost.example<br><br>"

            If ex.Response IsNot Nothing Then
                Using errResponse As WebResponse = ex.Response
                    Using errReader As New System.IO.StreamReader(errResponse.GetResponseStream())
                        sErr &= Encrypt(errReader.ReadToEnd, True, False, False)
                    End Using
                End Using
            End If
            sErr &= "<br>" & Encrypt(ex.Message, True, False, False)
            sErr &= "<br> URL: " & url


            Return sErr

        End Try


    End Function

    Public Function ShortDate(sVal As Object, Optional FormatString As String = "MM/dd/yyyy") As String
        If IsNothing(sVal) Then Return ""
        If IsDBNull(sVal) Then Return ""
        ' IsDate judges strings by the current culture; values that are not dates give "" instead
        ' of throwing.
        If IsDate(sVal) Then
            Return Format(CDate(sVal), FormatString)
        Else
            Return ""
        End If
    End Function

    Public Function ToHTML(val As Object, Optional Server As Object = Nothing) As String
        Dim sText As String = OverrideBlank(val)
        If Not IsNothing(Server) Then sText = Server.HTMLEncode(sText)
        ' Encoding happens before line breaks become "<br>", so the inserted tags are not escaped.
        Return Replace(sText, vbCrLf, "<br>")
    End Function

    '--------------------------------------
    '	QueryStringEncrytion, etc.
    '--------------------------------------
    Public Function EncryptQS(sQueryString As String) As String
        Return "QS=" & Encrypt(sQueryString)
    End Function

    Public Function Encrypt(sVal As String, Optional ByVal Hex As Boolean = True, Optional useNewMethod As Boolean = False, Optional tokenEncode As Boolean = False) As String

        If useNewMethod Then

            ' Blank input yields "" instead of encrypted empty text.
            If OverrideBlank(sVal).Length = 0 Then Return ""

            Dim sRes As String = Convert.ToBase64String(Encryptor2.EncryptStringToBytes(sVal, ENCRYPT2_KEY, ENCRYPT2_IV))

            If tokenEncode Then
                ' The Base64 text is token-encoded again so it can travel in a URL without "+",
                ' "/" or "=".
                Dim plaintextBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(sRes)
                Return HttpServerUtility.UrlTokenEncode(plaintextBytes)
            Else
                Return sRes
            End If


        Else

            ' The older encryptor is created on first use and kept for later calls on this
            ' instance.
            If enc Is Nothing Then
                enc = New Encryptor()
            End If
            Return enc.Encrypt(sVal, "ENCRYPTION_PASSPHRASE", Hex)

        End If

    End Function

    Public Function Decrypt(sVal As String, Optional Hex As Boolean = True, Optional useNewMethod As Boolean = False) As String

        If useNewMethod Then

            ' This expects plain Base64; a value produced with tokenEncode has to be token-decoded
            ' back to that Base64 text before it is passed here.
            Return Encryptor2.DecryptStringFromBytes(Convert.FromBase64String(sVal), ENCRYPT2_KEY, ENCRYPT2_IV)

        Else

            If enc Is Nothing Then enc = New Encryptor()
            Return enc.Decrypt(sVal, "ENCRYPTION_PASSPHRASE", Hex)

        End If

    End Function

    Public Sub AddLookupRunSql(data As ASObject, parms As ASObject, sql As String, Optional addParmHandoff As Boolean = True)

        ' Nothing is attached unless ReturnLookupSQL is enabled and sql is non-blank; the same
        ' encrypted SQL goes into data("run") and, when addParmHandoff is set,
        ' parms("__lookupRun").
        If Not OverrideBlank(GetAppSetting("ReturnLookupSQL"), False, "") Then Exit Sub
        If OverrideBlank(sql).Length = 0 Then Exit Sub
        Dim val = Me.Encrypt(sql)
        If data IsNot Nothing Then data("run") = val
        If addParmHandoff AndAlso parms IsNot Nothing Then parms("__lookupRun") = val


    End Sub


    Public Function ComputeHash(val As String, Optional publicToken As String = "") As String

        Return Encryptor2.ComputeHash(val, publicToken)


    End Function

    Public Function maskCCData(value As String, Optional visibleSpaces As Integer = 4) As String

        Dim sOut As String = ""

        value = OverrideBlank(value)
        ' Only the last visibleSpaces characters stay visible: "4111222233334444" gives twelve "*"
        ' then "4444". A value no longer than visibleSpaces comes back unmasked.
        For i As Integer = 0 To value.Length - 1
            If i < value.Length - visibleSpaces Then
                sOut = sOut & "*"
            Else
                sOut = sOut & value.Substring(i, 1)
            End If
        Next

        Return sOut

    End Function

    Public Function BuildLink(ByVal sPageName As String, ByVal sQS As String, Optional AddCheckDirty As Boolean = False) As String
        Dim sLink As String = ""

        ' Without a query string the link stays empty and sPageName is not used.
        If Len(sQS) > 0 Then
            sLink = sPageName & "?" & EncryptQS(sQS)
        End If

        ' With AddCheckDirty an empty link still yields "javascript:checkDirty('');".
        If AddCheckDirty Then
            Return "javascript:checkDirty('" & sLink & "');"
        End If

        Return sLink
    End Function

    '--------------------------------------
    '	Error Management
    '--------------------------------------
    Public Sub ErrorAdd(ByVal sError As String)
        arrErrors.Add(sError)
    End Sub

    Public Sub ErrorAdd(objError As ASObject)
        arrErrors.Add(objError)
    End Sub

    Public ReadOnly Property ErrorCount()
        Get
            ErrorCount = arrErrors.Count
        End Get
    End Property

    Public Sub ErrorClearAll()
        arrErrors.Clear()
    End Sub

    Public Function ci(Optional CultureIndex As Integer = -1) As CultureInfo

        If CultureIndex < 0 Then
            If _ci Is Nothing Then
                Try
                    ' A new CultureInfo is built from the LCID instead of using CurrentCulture
                    ' itself, so its DateTimeFormat can be changed below; if that LCID cannot be
                    ' constructed, 1033 is used.
                    _ci = New CultureInfo(CultureInfo.CurrentCulture.LCID)
                Catch
                    _ci = New CultureInfo(1033)
                End Try
            End If
        Else
            ' The cached culture is replaced only when a different LCID is asked for; a later call
            ' with no index keeps whatever culture was last chosen.
            If _ci Is Nothing Then _ci = New CultureInfo(CultureIndex)
            If _ci.LCID <> CultureIndex Then _ci = New CultureInfo(CultureIndex)
        End If

        ' These pattern changes are applied to the cached instance on every call, so every caller
        ' sharing it sees day-first short dates for these two cultures.
        Select Case _ci.LCID
            Case 4105 'Canada: English
                With _ci.DateTimeFormat
                    .ShortDatePattern = "dd/MM/yyyy"
                    .DateSeparator = "/"

                End With

            Case 3081 'Austrailia
                With _ci.DateTimeFormat
                    .MonthDayPattern = "d MMMM"
                    .ShortDatePattern = "dd/MM/yyyy"

                End With
        End Select

        Return _ci

    End Function

    Public Function ErrorGetHTML(Optional ByVal bNormalString As Boolean = False) As String
        Dim sError As String
        Dim sErrors As String = ""
        For Each sError In arrErrors
            If bNormalString Then sErrors = sErrors & sError & vbCrLf Else sErrors = sErrors & sError & "<br>"
        Next

        Return sErrors

    End Function

    Public Function TotalField(ByVal sFilter As String, ByVal dv As DataView, ByVal sField As String) As Double
        Dim result As Double
        Dim dTmp As Double
        Dim drv As DataRowView
        Dim ndv As DataView

        'Copy the table so the filter does not affect the original view
        ndv = dv.Table.Copy().DefaultView

        result = 0
        ndv.RowFilter = sFilter
        If ndv.Count > 0 Then
            For Each drv In ndv
                result += OverrideNull(drv(sField), 0.0, 2)
            Next
        End If

        Return result

    End Function

    Public Function RandomWebColor() As String

        Dim iOne As String = GenerateRandomWebChar()
        Dim iTwo As String = GenerateRandomWebChar()
        Dim iThree As String = GenerateRandomWebChar()

        ' Each random digit is doubled, so digits 3, A and 7 give "#33AA77".
        Return "#" & iOne & iOne & iTwo & iTwo & iThree & iThree

    End Function

    Private Function GenerateRandomWebChar() As String

        Dim RandomClass = New Random()
        Dim RandomNumber As Integer
        Dim sRes As String = ""

        RandomNumber = RandomClass.Next(0, 16)
        ' New Random() seeds itself from the system clock, so instances created back to back can
        ' produce the same digit; the pause lets the clock move between the three calls.
        Thread.Sleep(12)
        Select Case RandomNumber
            Case 0 To 9
                sRes = System.Convert.ToString(RandomNumber)
            Case 10
                sRes = "A"
            Case 11
                sRes = "B"
            Case 12
                sRes = "C"
            Case 13
                sRes = "D"
            Case 14
                sRes = "E"
            Case 15
                sRes = "F"

        End Select

        Return sRes

    End Function

    Public Function KeyList(value As Object) As String
        Dim vals As New List(Of String)
        For Each v In OverrideBlank(value).Split(","c)
            If v.Trim.Length = 0 Then Continue For
            ' Each item must be a whole number with an optional sign; anything else throws, so no
            ' other text reaches the SQL. Example: " 12, ,-3" gives "12,-3".
            vals.Add(Long.Parse(v.Trim, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
        Next
        ' With no keys the literal NULL is returned, so the list is never empty.
        If vals.Count = 0 Then Return "NULL"
        Return String.Join(",", vals)
    End Function

    Public Function SQLEscape(value As Object) As String
        Return OverrideBlank(value).Replace("'", "''")
    End Function

    Public Function SQLKey(value As Object) As String
        Dim result = SQLNumberValue(value)
        ' Example: "12.0" gives "12", while "12.5" throws.
        If result <> Decimal.Truncate(result) Then Throw New ArgumentException("SQLKey: not a whole number")
        Return result.ToString("0", CultureInfo.InvariantCulture)
    End Function

    Public Function SQLNumber(value As Object) As String
        Return SQLNumberValue(value).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function SQLNumberValue(value As Object) As Decimal

        'Returns the Decimal for a value, parsing it if it is a string. Throws if there is no value.

        If value Is Nothing OrElse IsDBNull(value) Then Throw New ArgumentException("SQL number: no value")

        If TypeOf value Is String Then
            Dim s = CStr(value).Trim()
            If s.Length = 0 Then Throw New ArgumentException("SQL number: no value")
            ' Only a sign and a "." decimal point are accepted, whatever the server culture, so
            ' "1,5" or "1e3" throw.
            Return Decimal.Parse(s, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture)
        End If

        ' Non-string values such as Integer or Double are converted with the invariant culture;
        ' types that cannot become a Decimal throw.
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)

    End Function


    Public Function ReportFormulaError(formula As String) As String

        'Returns the offending text of a report formula error, or an empty string if 
        'no error was encountered.

        For Each m As Match In reportFormulaToken.Matches(OverrideBlank(formula))
            ' The first offending token is returned, so a formula with several problems reports
            ' only the earliest.
            If m.Groups("bad").Success OrElse m.Groups("cmt").Success Then Return m.Value 'Malformed or comment.
            ' @@datefirst is the only system variable allowed; any other one is returned as the
            ' error text.
            If m.Groups("sys").Success AndAlso Not m.Value.Equals("@@datefirst", StringComparison.OrdinalIgnoreCase) Then Return m.Value 'Non-whitelisted system variable. 
            If m.Groups("word").Success AndAlso Not reportFormulaWords.Contains(m.Value) Then Return m.Value 'Invalid bare word.
        Next

        Return "" 'Success.

    End Function

    ''' <summary>
    ''' Only whole matches of reportFormulaRefOrText that are keys of names are replaced; everything
    ''' else is kept as written.
    ''' </summary>
    Public Function ReportFormulaRename(formula As String, names As System.Collections.IDictionary) As String

        'Replace aliases in the string with their translation from the alias list.

        Return reportFormulaRefOrText.Replace(OverrideBlank(formula), Function(m) If(names.Contains(m.Value), CStr(names(m.Value)), m.Value))

    End Function

    Public Function getSQLDate(inDate As Date, Optional includeTime As Boolean = False) As String

        Try

            'provide a calendar date to convert to a sql-formmated date/time stamp
            'output: yyyy/m/d hh:mm:ss (time is excluded by default)

            'declare variables then populate with the date just entered
            Dim dtConvertThis As Date = inDate
            ' Month, day and year are not zero-padded while the time parts are: month 3, day 5 and
            ' hour 9 give ".../3/5 09:..".
            Dim MM As String = dtConvertThis.Month.ToString
            Dim DD As String = dtConvertThis.Day.ToString
            Dim YYYY As String = dtConvertThis.Year.ToString
            Dim hh As String = dtConvertThis.Hour.ToString
            Dim mm_min As String = dtConvertThis.Minute.ToString
            Dim dd_sec As String = dtConvertThis.Second.ToString

            'year is always 4 digit

            'begin building the output
            Dim sVal As String = YYYY & "/" & MM & "/" & DD

            'If the requestor wants the time, then add it in here.
            'append the time (if it was) to the end of the main date variable
            'hh:mm:ss
            '11:45:22
            If includeTime = True Then
                'get the hour in line (prepend a 0 if necessary)
                While hh.Length < 2
                    hh = "0" & hh
                End While

                'get the minutes in line (prepend a 0 if necessary)
                While mm_min.Length < 2
                    mm_min = "0" & mm_min
                End While

                'get the seconds in line (prepend a 0 if necessary)
                While dd_sec.Length < 2
                    dd_sec = "0" & dd_sec
                End While

                'append the narrowed time variables to the end of our datestamp
                sVal = sVal & " " & hh & ":" & mm_min & ":" & dd_sec
            End If

            'send back the converted date.
            Return sVal

        Catch ex As Exception
            logError("getSQLDate: " & ex.Message & ". Call Stack: " & ex.StackTrace)
        End Try

        Return ""

    End Function

    Public Function getSQLDateRange(StartDate As Date, EndDate As Date, FieldName As String, Optional AddAnd As Boolean = False) As String

        Try

            'returns an SQL WHERE clause that manages inclusivity.

            'get rid of the timestamps for now
            Dim SD As String = "'" & getSQLDate(StartDate) & "'"
            Dim ED As String = "'" & getSQLDate(EndDate.AddDays(1)) & "'"
            Dim sVal As String = ""
            ' AddAnd prefixes " AND" so the clause can follow an existing condition.
            If AddAnd Then sVal &= " AND"
            sVal &= " " & FieldName & " >= " & SD & " AND " & FieldName & " < " & ED

            Return sVal

        Catch ex As Exception
            logError("getSQLDateRange: " & ex.Message & ". Call Stack: " & ex.StackTrace)
        End Try

        Return ""

    End Function

    Public Function isRequestFromPlatinum() As Boolean

        ' Matches anywhere in the request path, ignoring case.
        If HttpContext.Current.Request.Path.ToLower().Contains("platinum") Or HttpContext.Current.Request.Path.ToLower().Contains("wjapp") Then Return True

        ' root install without an app folder, outside development
        If AppFolder().Length = 0 AndAlso GetAppSetting("InstallLocation").ToUpper <> "DEVELOPMENT" Then Return True

        Return False

    End Function

    Public Function AppFolder() As String

        If _appFolder Is Nothing Then

            ' are we installed in a sub folder?
            Dim folder = OverrideBlank(ConfigurationManager.AppSettings("AppFolder")).Trim("/"c, "\"c)
            ' "root" forces a root install even when a platinum folder exists.
            If folder.ToLower() = "root" Then
                folder = "" ' user wants to use root even though "platinum" is present

            ElseIf folder.Length = 0 Then
                ' no obvious sign of a subfolder install ... but check for platinum
                Dim chkFolder = OverrideBlank(ConfigurationManager.AppSettings("platinumFolder"), "platinum")
                ' With no AppFolder setting, a default.aspx inside the folder named by
                ' platinumFolder, or "platinum" by default, makes that folder the app folder.
                Dim chkPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, chkFolder, "default.aspx")
                If File.Exists(chkPath) Then folder = chkFolder ' Is there a platinum install we should set as default?
            End If

            ' cache it so that we don't check every time
            _appFolder = IIf(folder.Length > 0, folder & "/", "")

        End If

        Return _appFolder

    End Function

    Public Function AppUrl() As String

        ' the magic value in config should be the public URL only - the app root in IIS should be the root path
        Dim prefix = GetAppSetting("PublicSiteAddress").TrimEnd("/")
        ' root app
        If AppFolder.Length = 0 Then Return prefix

        ' Example: PublicSiteAddress "site/" and AppFolder "platinum/" give "site/platinum", with
        ' exactly one slash between them.
        Return prefix & "/" & AppFolder.TrimEnd("/")

    End Function

    Public Function AppPhysicalPath() As String

        ' Forward slashes become backslashes, so "platinum/" turns into "platinum\" under the base
        ' directory.
        Return EndsWith(AppDomain.CurrentDomain.BaseDirectory, "\") & AppFolder.Replace("/", "\")

    End Function

    Public Function AppVirtualPath() As String
        ' path should be root for handler dispatcher (as in v6: http://localhost/3_0dev/A7500 - there, appRoot will be "/3_0dev/" and appFolder will be "A7500/")

        Return EndsWith(OverrideBlank(HttpRuntime.AppDomainAppVirtualPath, "/"), "/") & AppFolder()

    End Function

    Public Function StripAppVirtualPath(path As String) As String

        Dim appVirtualPath = OverrideBlank(HttpRuntime.AppDomainAppVirtualPath, "/").TrimEnd("/"c)
        ' Example: with app virtual path "/app", "/APP/x.aspx" becomes "/x.aspx"; a root app trims
        ' to "" and leaves every path unchanged.
        If appVirtualPath.Length > 0 AndAlso path.StartsWith(appVirtualPath & "/", StringComparison.OrdinalIgnoreCase) Then Return path.Substring(appVirtualPath.Length)

        Return path

    End Function

    Public Function LogosFolder() As String
        ' CommonFilePath takes precedence, then LogoFolder, then the site's "/logos" folder.
        If GetAppSetting("CommonFilePath").Length > 0 Then
            Return EndsWith(GetAppSetting("CommonFilePath"), "\") + "logos"
        Else
            Dim folder = GetAppSetting("LogoFolder")
            If folder.Length > 0 Then Return folder.TrimEnd("\"c)
            Return HttpContext.Current.Server.MapPath("/logos")
        End If
    End Function

    Public Function DeleteLogoFiles(baseName As String) As Boolean

        ' Return false if baseName isn't "selfcontained", true if logo file should certainly not exist (whether or not there were any candidates removed).

        If baseName.Length = 0 OrElse Path.GetFileName(baseName) <> baseName OrElse baseName.IndexOfAny(".*?".ToCharArray()) >= 0 Then Return False

        Dim di As New DirectoryInfo(LogosFolder())
        ' A missing logos folder means no logo file can exist, which counts as success.
        If Not di.Exists Then Return True
        ' The pattern "name.*" can also return files whose name only starts with baseName, such as
        ' "logo.old.png", so a file is deleted only when its name without extension equals
        ' baseName, ignoring case.
        For Each f In di.GetFiles(baseName & ".*")
            If String.Equals(Path.GetFileNameWithoutExtension(f.Name), baseName, StringComparison.OrdinalIgnoreCase) Then f.Delete()
        Next

        Return True

    End Function

End Class
