' Gathers shared helpers that rewrite DataRow, DataTable, Hashtable and array values in place:
' converting date fields to a time zone's local time or date, decrypting fields, and masking all
' but the last four characters. The table and array methods choose a zone index, sometimes looking
' one up for a user, then call a per-row helper, which calls ToLocalTime for each comma-separated
' field. ToLocalTime and TimeZoneName share a table of Win32TimeZone entries kept in web
' application state under "TimeZones", while the delta and offset helpers build their own table on
' each call. Other helpers build calendar date formats and markup, renumber a display order column
' in the database, compute named date ranges, convert between bytes and strings, handle GUIDs,
' look up MIME types in the registry, and check, size and resolve files and folders.
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Web
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.Security
Imports System.Net.Mail

Partial Public Class Utilities
#Region "Data"
#End Region

#Region " General Utilities "
#End Region

#Region "Date / Time"
    '-----------------------------------------------------------------------------------------
    '
    ' Time/Date
    '
    '-----------------------------------------------------------------------------------------
    Public Sub RowToLocalDate(ByVal row As DataRow, ByVal fields As String, ByVal index As Long)
        ' The field list is split on commas without trimming, so "A, B" looks for a column named "
        ' B" and skips it; missing columns and DBNull values are left untouched.
        Dim aFields() As String = fields.Split(",")
        Dim sField As String
        For Each sField In aFields
            If row.Table.Columns.Contains(sField) Then
                If Not IsDBNull(row(sField)) Then
                    ' dateOnly drops the time part after conversion, so the column holds midnight
                    ' of the local day; an unknown zone index still truncates the value to its
                    ' date.
                    row.Item(sField) = ToLocalTime(CDate(row(sField)), index, dateOnly:=True)
                End If
            End If
        Next

    End Sub
    Public Sub RowToDecrypt(ByVal row As DataRow, ByVal fields As String)
        Dim aFields() As String = fields.Split(",")
        Dim sField As String
        For Each sField In aFields
            If row.Table.Columns.Contains(sField) Then
                If Not IsDBNull(row(sField)) Then
                    ' ToDecrypt returns an empty string when decryption throws, so a value that
                    ' fails to decrypt is overwritten with "".
                    If row(sField) <> "" Then
                        row.Item(sField) = ToDecrypt(row(sField))
                    End If
                End If
            End If
        Next

    End Sub
    Public Sub RowToMask(ByVal row As DataRow, ByVal fields As String)
        Dim aFields() As String = fields.Split(",")
        Dim sField As String
        For Each sField In aFields
            If row.Table.Columns.Contains(sField) Then
                If Not IsDBNull(row(sField)) Then
                    ' Values of four or more characters become a fixed mask plus their last four,
                    ' e.g. "4111111111111111" becomes "**** **** **** 1111"; the mask length never
                    ' depends on the original length, and shorter values stay as they are.
                    If row(sField).Length >= 4 Then row.Item(sField) = "**** **** **** " & row(sField).Substring(row(sField).Length - 4)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' An explicit index wins; with index 0 and a positive userKey, the user's zone from Rights is
    ''' used and is also kept as the per-row fallback. When timeZoneIndexFieldName is given, each
    ''' row's own column replaces the index, and a DBNull there falls back to overrideTimeZone,
    ''' which stays 0 unless the user lookup ran.
    ''' </summary>
    Public Function TableToLocalTime(ByVal dt As DataTable, ByVal fields As String, Optional ByVal index As Long = 0, Optional ByVal userKey As Long = 0, Optional ByVal timeZoneIndexFieldName As String = Nothing) As DataTable
        Dim overrideTimeZone As Long = 0
        If index = 0 And userKey > 0 Then
            Dim u As New Rights(userKey, True)
            index = u.TimeZoneIndex
            overrideTimeZone = index
        End If
        For Each row As DataRow In dt.Rows
            ' Every row overwrites index when a zone column is named, so no row's zone carries
            ' over to the next.
            If timeZoneIndexFieldName IsNot Nothing Then
                index = OverrideNull(row(timeZoneIndexFieldName), overrideTimeZone)
            End If
            RowToLocalTime(row, fields, index)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Same zone selection as TableToLocalTime, but each row goes through RowToLocalDate, so
    ''' converted fields keep only the local date.
    ''' </summary>
    Public Function TableToLocalDate(ByVal dt As DataTable, ByVal fields As String, ByVal index As Long, Optional ByVal userKey As Long = 0, Optional ByVal timeZoneIndexFieldName As String = Nothing) As DataTable
        Dim overrideTimeZone As Long = 0
        If index = 0 And userKey > 0 Then
            Dim u As New Rights(userKey, True)
            index = u.TimeZoneIndex
            overrideTimeZone = index
        End If
        For Each row As DataRow In dt.Rows
            If timeZoneIndexFieldName IsNot Nothing Then
                index = OverrideNull(row(timeZoneIndexFieldName), overrideTimeZone)
            End If
            RowToLocalDate(row, fields, index)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' The table is changed in place and the same instance is returned, so callers may ignore the
    ''' result.
    ''' </summary>
    Public Function TableToDecrypt(ByVal dt As DataTable, ByVal fields As String) As DataTable
        For Each row As DataRow In dt.Rows
            RowToDecrypt(row, fields)
        Next
        Return dt
    End Function
    Public Function TableToMask(ByVal dt As DataTable, ByVal fields As String) As DataTable
        For Each row As DataRow In dt.Rows
            RowToMask(row, fields)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Index 0 looks up userKey through the sptUserGet procedure and uses its TimeZone column.
    ''' Unlike the row helpers, the full date and time are kept.
    ''' </summary>
    Public Function ASObjectToLocalTime(ByVal obj As com.TheSilentGroup.Fluorine.ASObject, ByVal fields As String, ByVal index As Long, Optional ByVal userKey As Long = 0) As com.TheSilentGroup.Fluorine.ASObject
        If index = 0 Then
            Dim d As New DAL()
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            Dim row As DataRow = d.ExecuteDataRow("sptUserGet")
            index = CLng(row("TimeZone"))
        End If
        Dim aFields() As String = fields.Split(",")
        Dim sField As String

        For Each sField In aFields
            ' Indexing a key the object doesn't hold gives Nothing, so absent fields are skipped,
            ' as are DBNull values.
            If CType(obj, Hashtable)(sField) IsNot Nothing Then
                If Not IsDBNull(CType(obj, Hashtable)(sField)) Then CType(obj, Hashtable)(sField) = ToLocalTime(CDate(CType(obj, Hashtable)(sField)), index)
            End If
        Next

        Return obj
    End Function
    ''' <summary>
    ''' Uses the same sptUserGet lookup as ASObjectToLocalTime when index is 0, then passes each
    ''' element to ObjectToLocalTime, which changes the elements themselves, not the array slots.
    ''' </summary>
    Public Function ArrayToLocalTime(ByVal dt As Object(), ByVal fields As String, ByVal index As Long, Optional ByVal userKey As Long = 0) As Object()
        Dim row As Object
        If index = 0 Then
            Dim dd As New DAL()
            dd.AddParameter("@UserKey", SqlDbType.Int, userKey)
            Dim drow As DataRow = dd.ExecuteDataRow("sptUserGet")
            index = CLng(drow("TimeZone"))
        End If
        For rcount As Long = 0 To dt.Length - 1
            row = dt(rcount)
            ObjectToLocalTime(row, fields, index)
        Next

        Return dt
    End Function
    ''' <summary>
    ''' row(sField) is late-bound and resolved at run time on the element's default property, so
    ''' elements must accept a string key. The Long index from ArrayToLocalTime is narrowed to
    ''' Integer here.
    ''' </summary>
    Public Sub ObjectToLocalTime(ByVal row As Object, ByVal fields As String, ByVal index As Integer)
        Dim aFields() As String = fields.Split(",")
        Dim sField As String
        For Each sField In aFields
            If row(sField) IsNot Nothing Then
                If Not IsDBNull(row(sField)) Then row(sField) = ToLocalTime(CDate(row(sField)), index)
            End If
        Next

    End Sub
    ' -------------------------------------------------------------------------------------
    '   Convert a Date/Time value to Standard or Daylight Saving Time
    ' -------------------------------------------------------------------------------------
    ' The ToLocalTime function returns Local/Display time.
    '
    ' dteTime = Date/Time value to convert
    '
    ' TimeZoneIndex = Index of time zone to convert 'to'
    '' -------------------------------------------------------------------------------------
    Public Function ToLocalTime(ByVal dteTime As DateTime, ByVal TimeZoneIndex As Integer, Optional ByVal organizerTimeZoneIndex As Integer = -1, Optional ByVal daylightCheckDate As DateTime = #1/1/1900#, Optional ByVal dateOnly As Boolean = False) As DateTime
        ' With an organizer zone that differs from the target, the time is first converted to
        ' organizer local time and then shifted by the difference between the two zones' offsets.
        ' Example: organizer -5h and target -8h give a delta of -3h, so 15:00 organizer time
        ' becomes 12:00. A zero delta, including one from an unknown index, falls through to a
        ' direct conversion.
        If organizerTimeZoneIndex >= 0 And organizerTimeZoneIndex <> TimeZoneIndex Then
            ' #1/1/1900# marks "no check date"; in that case the time being converted decides
            ' whether daylight offsets apply.
            If daylightCheckDate = #1/1/1900# Then daylightCheckDate = dteTime
            Dim delta As TimeSpan = getTimeZoneDelta(daylightCheckDate, organizerTimeZoneIndex, TimeZoneIndex)
            If delta.Ticks <> 0 Then
                Return ToLocalTime(dteTime, organizerTimeZoneIndex).Add(delta)
            End If
        End If

        Dim tz As Win32TimeZone
        ' The zone table is built once and stored in Application state; tzs and atzs are class
        ' fields, so after this block tzs holds the table used below. If two zones share an index,
        ' the first one is kept. A current HTTP request is required.
        If HttpContext.Current.Application("TimeZones") Is Nothing Then
            atzs = TimeZones.GetTimeZones
            For Each tz In atzs
                If Not tzs.ContainsKey(tz.Index) Then tzs.Add(tz.Index, tz)
            Next
            HttpContext.Current.Application.Lock()
            HttpContext.Current.Application("TimeZones") = tzs
            HttpContext.Current.Application.UnLock()
        Else
            tzs = HttpContext.Current.Application("TimeZones")
        End If

        Dim LT As DateTime
        ' An index not in the table returns the input unchanged, or truncated to its date when
        ' dateOnly is set, so a bad index never throws here.
        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            If dateOnly = True Then
                dteTime = New DateTime(dteTime.Year, dteTime.Month, dteTime.Day)
                Return dteTime
            Else
                Return dteTime
            End If
        End If

        ' The zone object does the conversion; truncation comes afterwards, so the kept day is the
        ' local calendar day, not the input's.
        LT = tz.ToLocalTime(dteTime)
        If dateOnly = True Then LT = New DateTime(LT.Year, LT.Month, LT.Day)
        tz = Nothing
        Return LT

    End Function
    Public Function ToDecrypt(ByVal rowData As String) As String
        ' Nothing gives ""; when Decrypt throws, output is still "", so every failure also returns
        ' "".
        If IsNothing(rowData) Then Return ""
        Dim output As String = ""
        Try
            output = Decrypt(rowData, True, False)
            Return output
        Catch ex As Exception
            Return output
        End Try
    End Function
    ''' <summary>
    ''' Builds a fresh zone table on each call instead of using the application cache. Returns zone
    ''' 2's offset minus zone 1's at dte, with each zone choosing daylight or standard by its own
    ''' rules; an unknown index on either side gives zero.
    ''' </summary>
    Public Function getTimeZoneDelta(ByVal dte As DateTime, ByVal timeZoneIndex1 As Integer, ByVal timeZoneIndex2 As Integer) As TimeSpan
        Dim atzs() As Win32TimeZone = Nothing
        Dim tzs As Hashtable = New Hashtable()
        If atzs Is Nothing Then
            atzs = TimeZones.GetTimeZones()
            For Each tz As Win32TimeZone In atzs
                If Not tzs.ContainsKey(tz.Index) Then tzs.Add(tz.Index, tz)
            Next
        End If
        Dim tz1 As Win32TimeZone
        If tzs.ContainsKey(timeZoneIndex1) Then
            tz1 = tzs(timeZoneIndex1)
        Else
            Return New TimeSpan(0)
        End If
        Dim tz2 As Win32TimeZone
        If tzs.ContainsKey(timeZoneIndex2) Then
            tz2 = tzs(timeZoneIndex2)
        Else
            Return New TimeSpan(0)
        End If
        Dim tz1off As TimeSpan
        ' Each zone is tested on its own, so the result can mix one zone's DaylightOffset with the
        ' other's StandardOffset when only one observes daylight time on dte.
        If tz1.IsDaylightSavingTime(dte) Then
            tz1off = tz1.DaylightOffset
        Else
            tz1off = tz1.StandardOffset
        End If
        Dim tz2off As TimeSpan
        If tz2.IsDaylightSavingTime(dte) Then
            tz2off = tz2.DaylightOffset
        Else
            tz2off = tz2.StandardOffset
        End If
        Return tz2off - tz1off
    End Function
    ''' <summary>
    ''' Keeps an event's wall-clock hour steady across a daylight change in its original zone. An
    ''' originalEventStart equal to the default DateTime value means there is no original start, and
    ''' value comes back unchanged. Otherwise the zone's UTC offsets at the original start and at
    ''' value are compared, and value is shifted by the difference.
    ''' </summary>
    Public Function calOriginalDaylightOffset(ByVal value As DateTime, ByVal originalEventStart As DateTime, ByVal originalTimeZoneIndex As Integer, Optional ByVal toUTC As Boolean = False) As DateTime
        If originalEventStart <> #12:00:00 AM# Then
            Dim originaltz As TimeZone = TimeZones.GetTimeZone(originalTimeZoneIndex)
            Dim originalOffset As TimeSpan = originaltz.GetUtcOffset(originalEventStart)
            Dim currentOffset As TimeSpan = originaltz.GetUtcOffset(value)
            If originalOffset = currentOffset Then
                Return value
            Else
                If toUTC Then
                    ' Example: original offset -5h and current -4h give +1 hour when toUTC is set
                    ' and -1 hour otherwise. Only the Hours component of each offset is used, so
                    ' minutes are ignored.
                    Return DateAdd(DateInterval.Hour, currentOffset.Hours - originalOffset.Hours, value)
                Else
                    Return DateAdd(DateInterval.Hour, originalOffset.Hours - currentOffset.Hours, value)
                End If
            End If
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' Uses the same table build and daylight test as getTimeZoneDelta for a single zone; an
    ''' unknown index gives zero, which looks the same as a zone at UTC.
    ''' </summary>
    Public Function getTimeZoneOffset(ByVal dte As DateTime, ByVal timeZoneIndex As Integer) As TimeSpan
        Dim atzs() As Win32TimeZone = Nothing
        Dim tzs As Hashtable = New Hashtable()
        If atzs Is Nothing Then
            atzs = TimeZones.GetTimeZones()
            For Each tz As Win32TimeZone In atzs
                If Not tzs.ContainsKey(tz.Index) Then tzs.Add(tz.Index, tz)
            Next
        End If
        Dim tz1 As Win32TimeZone
        If tzs.ContainsKey(timeZoneIndex) Then
            tz1 = tzs(timeZoneIndex)
        Else
            Return New TimeSpan(0)
        End If
        Dim tz1off As TimeSpan
        If tz1.IsDaylightSavingTime(dte) Then
            tz1off = tz1.DaylightOffset
        Else
            tz1off = tz1.StandardOffset
        End If
        Return tz1off
    End Function
    ''' <summary>
    ''' Uses the same "TimeZones" Application entry as ToLocalTime but fills a local table. Unknown
    ''' indexes give "???". The name is chosen for the current server time, so it changes with
    ''' whether daylight time applies now.
    ''' </summary>
    Public Function TimeZoneName(ByVal TimeZoneIndex As Integer) As String
        Dim atzs() As Win32TimeZone
        Dim tzs As New Hashtable
        Dim tz As Win32TimeZone
        Dim cApp As System.Web.HttpContext
        cApp = System.Web.HttpContext.Current
        If cApp.Application("TimeZones") Is Nothing Then
            atzs = TimeZones.GetTimeZones
            For Each tz In atzs
                If Not tzs.ContainsKey(tz.Index) Then tzs.Add(tz.Index, tz)
            Next
            cApp.Application("TimeZones") = tzs
        Else
            tzs = cApp.Application("TimeZones")
        End If

        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            Return "???"
        End If
        Return tz.GetNameLocalTime(Now)

    End Function
#End Region
#Region "calendar "
    Public Function CalControlDateFormat(Optional ByVal CultureIndex As Integer = -1) As String
        If CultureIndex = -1 Then
            ' When -1 is passed and s is not set, -1 is handed to ci unchanged.
            If Not IsNothing(s) Then
                CultureIndex = s.Culture
            End If
        End If
        ' Maps the culture's short date pattern to single-letter tokens: dd→d, MM and M→m, yyyy
        ' and yy→Y. Example: "MM/dd/yyyy" becomes "m/d/Y" and "d.M.yyyy" becomes "d.m.Y". MM is
        ' replaced before M so it doesn't become "mm", and yyyy before yy so it doesn't become
        ' "YY".
        Dim CalendarFormat As String = ci(CultureIndex).DateTimeFormat.ShortDatePattern
        CalendarFormat = Replace(CalendarFormat, "dd", "d")
        CalendarFormat = Replace(CalendarFormat, "MM", "m")
        CalendarFormat = Replace(CalendarFormat, "M", "m")
        CalendarFormat = Replace(CalendarFormat, "yyyy", "Y")
        CalendarFormat = Replace(CalendarFormat, "yy", "Y")
        Return CalendarFormat
    End Function
    Public Function CalShortDate(Optional ByVal CultureIndex As Integer = -1) As String
        If CultureIndex = -1 Then
            If Not IsNothing(s) Then
                CultureIndex = s.Culture
            End If
        End If
        Return ci(CultureIndex).DateTimeFormat.ShortDatePattern
    End Function
    ''' <summary>
    ''' Returns a link that calls showcal on entry lCalIndex of A_CALENDARS, with an image whose id
    ''' is "cal" plus that index. A script then sets the sCalInit object's control name and picture
    ''' name to that image and creates a calendar with CAL_TPL. sCalName is inserted into a
    ''' single-quoted script string exactly as given.
    ''' </summary>
    Public Function ShowCal(ByVal lCalIndex As Long, ByVal sCalName As String, Optional ByVal sCalInit As String = "CAL_INIT") As String
        Dim sTextBuild As New StringBuilder()
        sTextBuild.Append("<a href='javascript:A_CALENDARS[" & lCalIndex & "].showcal();'><img src='../images/cal.gif' id='cal" & lCalIndex & "' border='0' align='absmiddle'></a>")
        sTextBuild.Append("<script language='JavaScript'>" & sCalInit & ".controlname = '" & sCalName & "';" & sCalInit & ".pictname= 'cal" & lCalIndex & "';new calendar(" & sCalInit & ", CAL_TPL);</script>")
        Return sTextBuild.ToString
    End Function

#End Region

#Region " Sorting "

    ''' <summary>
    ''' Renumbers rows 1, 2, 3… in the view's current order and issues an UPDATE only for rows whose
    ''' stored value (DBNull read as 0) differs. Example: stored orders 1, 3, 7 lead to updates for
    ''' the second and third rows only, to 2 and 3. Only the database changes; the view's rows keep
    ''' their old values.
    ''' </summary>
    Public Sub resetDisplayOrder(ByRef dv As DataView, ByVal tableName As String, ByVal primaryKeyField As String, Optional ByVal displayOrderField As String = "DisplayOrder")
        Dim newSequence As Long = 1
        Dim d As DAL
        d = New DAL

        For i As Long = 0 To dv.Count - 1
            Dim k As DataRowView = dv.Item(i)
            If OverrideNull(k(displayOrderField), 0L) <> newSequence Then
                ' Names and values are placed directly into the SQL text, so the key value is
                ' written unquoted and must be numeric.
                Dim sSQL As String = "UPDATE " & tableName & " SET " & displayOrderField & " = " & newSequence & _
                " WHERE " & primaryKeyField & " = " & OverrideNull(k(primaryKeyField), 0L)
                ' Called before each statement because the same DAL instance is reused throughout
                ' the loop.
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            End If
            ' The counter advances for every row, updated or not, so each number always matches
            ' the row's position in the view.
            newSequence = newSequence + 1
        Next
    End Sub

#End Region
#Region "Date Ranges"
    '-----------------------------------------------------------------------------------------
    '
    ' Calculations
    '
    '-----------------------------------------------------------------------------------------
    Public Sub DateRange(ByVal Range As Range, ByRef StartDate As DateTime, ByRef EndDate As DateTime)
        '// handle date range type
        Select Case Range
            ' A Range value not matched below leaves StartDate and EndDate as the caller passed
            ' them.
            Case Utilities.Range.ThisYear
                ' Dates are built from the year, month and day numbers, so the culture does not
                ' matter.
                StartDate = New DateTime(Now.Year, 1, 1)
                ' Year and month ranges run from the first day to the last day, both at midnight,
                ' e.g. 1 January to 31 December of the current year.
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)

            Case Utilities.Range.ThisMonth
                StartDate = New DateTime(Now.Year, Now.Month, 1)
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)

            Case Utilities.Range.ThisWeek
                ' Weekday with Sunday first gives 1 for Sunday through 7 for Saturday, so this
                ' lands on this week's Sunday; on a Wednesday (4) it goes back 3 days. EndDate is
                ' the next Sunday, seven days later, not the last day of the week.
                StartDate = Today.AddDays(-1 * Weekday(Today, FirstDayOfWeek.Sunday) + 1)
                EndDate = StartDate.AddDays(7)

            Case Utilities.Range.Today
                StartDate = Today
                EndDate = Today

            Case Utilities.Range.LastYear
                StartDate = New DateTime(Now.Year - 1, 1, 1)
                EndDate = StartDate.AddYears(1)
                EndDate = EndDate.AddDays(-1)

            Case Utilities.Range.LastMonth
                ' January wraps to December of the previous year, because month 0 is not a valid
                ' DateTime month.
                If Now.Month = 1 Then
                    StartDate = New DateTime(Now.Year - 1, 12, 1)
                Else
                    StartDate = New DateTime(Now.Year, Now.Month - 1, 1)
                End If
                EndDate = StartDate.AddMonths(1)
                EndDate = EndDate.AddDays(-1)

            Case Utilities.Range.LastWeek
                ' Goes back Weekday plus 6 days, to the Sunday a week before this week's Sunday;
                ' on a Wednesday (4) that is 10 days back, and EndDate is this week's Sunday.
                StartDate = Today.AddDays(-1 * Weekday(Today, FirstDayOfWeek.Sunday) - 6)
                EndDate = StartDate.AddDays(7)

            Case Utilities.Range.YearToDate '// YTD is exactly that.
                StartDate = New DateTime(Now.Year, 1, 1)
                EndDate = Today

            Case Utilities.Range.MonthToDate '// MMT is exactly that.
                StartDate = New DateTime(Now.Year, Now.Month, 1)
                EndDate = Today

        End Select
    End Sub
    Public Sub DateRange(ByVal Range As Range, ByRef sStartDate As String, ByRef sEndDate As String)
        Dim dStart As DateTime
        Dim dEnd As DateTime

        ' dStart and dEnd start at the default DateTime, so an unmatched Range yields that date's
        ' text for both.
        Call DateRange(Range, dStart, dEnd)
        ' ToShortDateString follows the current thread culture, so the strings' format varies by
        ' request culture.
        sStartDate = dStart.ToShortDateString
        sEndDate = dEnd.ToShortDateString
    End Sub
#End Region

#Region "Byte/String"
    '-----------------------------------------------------------------------------------------
    '
    ' Byte/String Convertors
    '
    '-----------------------------------------------------------------------------------------
    Public Function ByteString(ByVal Value() As Byte, Optional ByVal MultiLine As Boolean = False) As String
        ' MultiLine reads lines with StreamReader, which assumes UTF-8 and honours a byte order
        ' mark, and rejoins them with CRLF. LF, CR and CRLF endings all become CRLF, a CRLF
        ' follows the last line of non-empty input, and empty input gives "".
        If MultiLine Then
            Dim stream As New MemoryStream(Value)
            Dim reader As New StreamReader(stream) ' To extract lines from string.
            Dim builder As New System.Text.StringBuilder ' String appending.
            Dim sLine As String

            sLine = ""
            Do
                sLine = reader.ReadLine()
                If sLine IsNot Nothing Then builder.Append(sLine & vbCrLf)
            Loop Until sLine Is Nothing

            reader.Close()
            Return builder.ToString
        Else
            Dim encoding As New System.Text.UTF8Encoding
            ' This branch keeps line endings as they are, and a leading byte order mark stays in
            ' the string as a character.
            Return encoding.GetString(Value)
        End If
    End Function
    Public Function ByteString(ByVal Value As String) As Byte()
        Dim encoding As New System.Text.UTF8Encoding
        ' Encodes as UTF-8 with no byte order mark; a Nothing string makes GetBytes throw.
        Return encoding.GetBytes(Value)
    End Function

#End Region
#Region "GUID"
    '-----------------------------------------------------------------------------------------
    '
    ' Globally Unique Identifier
    '
    '-----------------------------------------------------------------------------------------
    Public Function AppendText(ByVal BaseString As String, ByVal Prefix As String, ByVal Line As String, Optional ByVal LinePrefix As String = "<br>", Optional ByVal LineEnd As String = "") As String
        ' An empty or Nothing Line leaves BaseString unchanged. Otherwise the first entry is
        ' Prefix & Line & LineEnd, and each later entry also gets LinePrefix in front. Example:
        ' Prefix "- " with "a" and then "b" gives "- a", then "- a<br>- b".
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
    Public Function cGUID(ByVal sGUID As String) As Guid
        Try
            ' Any string Guid cannot parse, including Nothing, returns the default Guid instead of
            ' throwing, so callers cannot tell a bad string from that value.
            Return New Guid(sGUID)
        Catch
            Return New Guid()
        End Try
    End Function
    Public Function cGUID(ByVal gGUID As Guid) As String
        ' Standard hyphenated form in capitals, for comparing with stored upper-case keys.
        Return gGUID.ToString.ToUpper
    End Function
    Public Function cGUID(ByVal gGUID As Object) As String
        ' A boxed Guid gives the same text as the Guid overload, any other object just has its
        ' ToString upper-cased, and Nothing gives "".
        If gGUID Is Nothing Then Return ""
        Return gGUID.ToString.ToUpper
    End Function
#End Region
#Region "Mime"
    '-----------------------------------------------------------------------------------------
    '
    ' Mime Types
    '
    '-----------------------------------------------------------------------------------------
    Public Function MimeType(ByVal Extension As String) As String
        ' Returns the Content Type value of the extension's key under HKEY_CLASSES_ROOT. A Nothing
        ' argument, a missing key or value, or any registry error gives application/octet-stream,
        ' so results depend on what the server has registered.
        Dim extensionKey As Microsoft.Win32.RegistryKey
        Dim mime As String

        If Extension Is Nothing Then
            Return "application/octet-stream" 'Return the default mimetype if no extension is also given
        End If

        ' The leading dot is added so "pdf" and ".pdf" find the same key.
        If Not Extension.StartsWith(".") Then
            Extension = "." & Extension
        End If

        Try
            extensionKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Extension, False)
            If extensionKey Is Nothing Then
                Return "application/octet-stream" 'Extension key does not exist.
            End If

            mime = extensionKey.GetValue("Content Type", "application/octet-stream")

            Return mime
        Catch
            Return "application/octet-stream"
        End Try
    End Function
#End Region

#Region "UUID"
    Public Function UniqueName(Optional ByVal sPrefix As String = "") As Object
        ' The result is the prefix followed by a new GUID in lower-case hyphenated form; it is
        ' returned as Object but is always a String.
        Return sPrefix & System.Guid.NewGuid.ToString
    End Function
#End Region

#Region "File / Folder"
    '-----------------------------------------------------------------------------------------
    '
    ' File / Folder
    '
    '-----------------------------------------------------------------------------------------
    Public Function FileExists(ByVal sFilePath As String, ByVal BuildPath As Boolean) As Boolean
        Dim sFolderPath As String
        ' The folder is everything before the last backslash. With no backslash, LastIndexOf
        ' returns -1 and Left throws on the negative length; forward slashes are not treated as
        ' separators.
        sFolderPath = Left(sFilePath, sFilePath.LastIndexOf("\"))
        If BuildPath Then
            If Not Directory.Exists(sFolderPath) Then Directory.CreateDirectory((sFolderPath))
        End If

        Dim oInfo As FileInfo
        oInfo = New FileInfo(sFilePath)
        ' The result reports only whether the file exists, even when its folder was just created.
        Return oInfo.Exists
    End Function
    Public Function FileExists(ByVal sFilePath As String) As Boolean
        Dim oInfo As New IO.FileInfo(sFilePath)
        Return oInfo.Exists
    End Function
    Public Function FolderExists(ByVal sPath As String) As Boolean
        Return Directory.Exists(sPath)
    End Function
    Public Function FolderExists(ByVal sPath As String, ByVal BuildPath As Boolean) As Boolean
        ' CreateDirectory also creates missing parents. A failure is recorded through ErrorAdd and
        ' returns False instead of throwing.
        If BuildPath Then
            If Directory.Exists(sPath) Then
                Return True
            Else
                Try
                    Directory.CreateDirectory(sPath)
                    Return True
                Catch ex As Exception
                    ErrorAdd(ex.Message)
                    Return False
                End Try
            End If
        Else
            Return FolderExists(sPath)
        End If
    End Function
    Public Function FolderSize(ByVal path As String) As Long
        ' A missing folder gives 0 instead of an exception.
        If FolderExists(path, False) Then
            Dim di As New DirectoryInfo(path)
            Return FolderSize(di)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Sums every file length in the tree by recursing into each subfolder. Errors from GetFiles or
    ''' GetDirectories, such as denied access, propagate to the caller.
    ''' </summary>
    Public Function FolderSize(ByVal di As DirectoryInfo) As Long
        Dim size As Long = 0
        Dim cFile As FileInfo
        Dim cachedFiles() As FileInfo = di.GetFiles

        For Each cFile In cachedFiles
            size += cFile.Length
        Next

        Dim diSub As DirectoryInfo
        Dim folders() As DirectoryInfo = di.GetDirectories
        For Each diSub In folders
            size += FolderSize(diSub)
        Next

        Return size
    End Function
    Public Function EndsWith(ByVal sString As String, Optional ByVal EndingString As String = "\") As String
        ' Appends the ending only when it is missing: "C:\data" becomes "C:\data\" and "C:\data\"
        ' is returned as is. Nothing gives "" and an empty string gives just the ending.
        If IsNothing(sString) Then Return ""
        If sString.EndsWith(EndingString) Then
            Return sString
        Else
            Return sString & EndingString
        End If
    End Function
    ' A return page given by a login form: kept when it is a page of this site or of the site that posted the form; another host gives "".
    Public Function ReturnPageOfSite(ByVal returnPage As String, ByVal request As HttpRequest) As String
        Dim returnUri As Uri = Nothing
        ' Only an absolute URI can pass. Its host is compared with this request's host and with
        ' the referrer's host, ignoring case, scheme and port, so http and https on the same host
        ' both pass.
        If Uri.TryCreate(returnPage, UriKind.Absolute, returnUri) AndAlso (String.Equals(returnUri.Host, request.Url.Host, StringComparison.OrdinalIgnoreCase) OrElse (request.UrlReferrer IsNot Nothing AndAlso String.Equals(returnUri.Host, request.UrlReferrer.Host, StringComparison.OrdinalIgnoreCase))) Then Return returnPage
        Return ""
    End Function
    ''' <summary>
    ''' Returns the full path of relativePath inside root, or "" when either is empty, the relative
    ''' part is rooted, the path is malformed, or the normalised result falls outside root. Example:
    ''' root C:\site with "img/a.png" gives C:\site\img\a.png, while "..\web.config" normalises to
    ''' C:\web.config and is rejected.
    ''' </summary>
    Public Function ResolveUnderRoot(ByVal root As String, ByVal relativePath As String) As String
        If String.IsNullOrEmpty(root) OrElse String.IsNullOrEmpty(relativePath) Then Return ""
        relativePath = relativePath.Replace("/", "\")

        Dim rootWithSeparator As String
        Dim combined As String

        Try
            If Path.IsPathRooted(relativePath) Then Return ""
            ' The trailing separator stops a sibling such as C:\site2 from counting as inside
            ' C:\site; the later prefix comparison ignores case.
            rootWithSeparator = EndsWith(Path.GetFullPath(root), Path.DirectorySeparatorChar)
            combined = Path.GetFullPath(Path.Combine(rootWithSeparator, relativePath))
        Catch ex As Exception
            Return ""
        End Try

        If Not combined.StartsWith(rootWithSeparator, StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If

        Return combined
    End Function
    Public Function FileName(ByVal FullName As String) As String
        ' Mid is 1-based, hence pos + 2: for "C:\a\b.txt", pos is 4 and Mid from 6 gives "b.txt".
        ' A name with no backslash is returned whole.
        Dim pos As Integer = FullName.LastIndexOf("\")
        If pos = -1 Then Return FullName
        Return Mid(FullName, pos + 2)
    End Function
    ''' <summary>
    ''' Calls on FullName are late-bound. Nothing, DBNull, an empty value, a name with no dot and a
    ''' trailing dot all give "". Otherwise the text after the last dot is returned, e.g. "a.tar.gz"
    ''' gives "gz", and a dot in a folder name counts, so "c:\x.y\file" gives "y\file".
    ''' </summary>
    Public Function FileExtension(ByVal FullName As Object) As String
        If FullName Is Nothing Then Return ""
        If IsDBNull(FullName) Then Return ""
        If Len(FullName) = 0 Then Return ""
        Dim pos As Integer = FullName.LastIndexOf(".")
        If pos = -1 Then Return ""
        Return Mid(FullName, pos + 2)
    End Function
    Public Function allowedFileType(ByVal fileName As Object, Optional ByVal allowed As String = "|jpg|jpeg|png|gif|csv|ofx|qbo|qfx|txt|xml|ics|", Optional ByVal notAllowed As String = "aspx|asp|exe|dll") As Boolean
        ' The extension is lower-cased and wrapped in pipes before each search, so "PNG" matches
        ' "|png|" while "pn" finds nothing inside "png".
        Dim ext As String = FileExtension(fileName).ToLower
        If Len(ext) = 0 Then Return False
        ' The notAllowed list is checked first, and anything not found in allowed is refused,
        ' including names with no extension; "photo.PNG" passes, "report.pdf" does not.
        If notAllowed.IndexOf("|" & ext & "|") > -1 Then Return False
        If allowed.IndexOf("|" & ext & "|") > -1 Then Return True
        Return False
    End Function
#End Region


End Class
