' Formatting helpers on the partial Utilities class turn raw values, often taken from data rows,
' into display strings: numbers, currency, postal addresses, dates and times, and compact ISO or
' iCalendar timestamps. CSVRunReport is the main consumer; it walks a DataView using a column and
' grouping description and hands date columns to FormatDate, FormatTime and FormatDateTime.
' Several date helpers accept -1 as the culture index and then take s.Culture when s is set. The
' helper region converts local times to UTC through a time zone table that is filled once into
' atzs and tzs and then reused by later calls.
Imports System.Runtime.Serialization
Imports System.Text
Imports System.DirectoryServices
Imports System.Net.Mail
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData.Calendar
Imports DDay.iCal
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Collections.Generic
Imports EWSoftware.PDI
Imports System.Globalization
Imports System.Web.HttpContext
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Collections.Concurrent
Imports ChilkatDotNet45

Partial Public Class Utilities

#Region "Format"
    ''' <summary>
    ''' reportData(0) holds column sections read by "name", "dataType", "formatstring" and
    ''' "dataField", and reportData(1) holds grouping sections read by "name". The output is a
    ''' header line of column names followed by one quoted line per row. A block of group heading
    ''' lines is written whenever the grouping values change from the previous row.
    ''' </summary>
    Public Function CSVRunReport(ByVal dv As DataView, ByVal reportData As Object) As StringBuilder
        Dim item As System.Data.DataRowView
        Dim csv As New StringBuilder

        Dim count As Integer, total_fields As Integer, fields As Integer

        Dim columns, groupings As Object
        Dim _dateFormat As String
        Dim section As ASObject, subsection As ASObject

        Dim tValue As String
        ' Passed as the culture argument to the date helpers, so date columns get the same result
        ' as calling those helpers with their -1 default.
        Dim tOffset As Integer = -1
        ' Starts as "|", which a built group value (always ending in ";") can never equal, so the
        ' first row always writes the group headings.
        Dim groupKey As String = "|"
        Dim groupValue As String

        columns = reportData(0)
        groupings = reportData(1)

        If columns.length > 0 Then csv.Append(Chr(34))
        fields = 0
        If Not groupings Is Nothing Then
            fields = groupings.length
        End If
        count = 1
        total_fields = columns.length

        count = 1
        For Each section In columns
            csv.Append(section("name"))
            ' Fields are joined as quote-comma-quote and the last one is closed with a quote, so
            ' columns A, B and C give "A","B","C".
            If count < total_fields Then
                csv.Append(Chr(34) & "," & Chr(34))
            Else
                csv.Append(Chr(34))
            End If
            count = count + 1
        Next
        csv.append(vbCrLf)

        For Each item In dv
            count = 1
            groupValue = ""

            ' Builds a change key from the upper-cased grouping values. For example, groupings
            ' Region and City with row values east and Oslo give "EAST;OSLO;".
            If fields > 0 Then
                For Each subsection In groupings
                    tValue = OverrideNull(item(subsection("name")), "").ToUpper
                    groupValue &= tValue & ";"
                Next
            End If

            ' Writes one line per grouping, such as "REGION:  EAST" and then "CITY:  OSLO".
            ' Embedded quotes in the value are doubled.
            If groupKey <> groupValue And fields > 0 Then
                For Each subsection In groupings
                    tValue = OverrideNull(item(subsection("name")), "").ToUpper
                    csv.Append(Chr(34))
                    csv.Append(subsection("name").ToString.ToUpper & ":  " & tValue.Replace("""", """"""))
                    csv.Append(Chr(34))
                    csv.append(vbCrLf)
                    count = count + 1
                Next
                groupKey = groupValue
            End If

            count = 1
            If total_fields > 0 Then
                csv.Append(Chr(34))
            End If
            For Each section In columns
                ' LocalTime and ShortTime both map to FormatTime, and LocalDateTime and
                ' ShortDateTime both map to FormatDateTime. Any other format string gets a short
                ' date from FormatDate. Date output is appended without quote doubling.
                If section("dataType") = "date" Then
                    Select Case CStr(section("formatstring"))
                        Case "LocalTime"
                            csv.Append(FormatTime(item(section("dataField")), tOffset))
                        Case "ShortTime"
                            csv.Append(FormatTime(item(section("dataField")), tOffset))
                        Case "LocalDateTime"
                            csv.Append(FormatDateTime(item(section("dataField")), tOffset))
                        Case "ShortDateTime"
                            csv.Append(FormatDateTime(item(section("dataField")), tOffset))
                        Case Else
                            csv.Append(FormatDate(item(section("dataField")), tOffset))
                    End Select
                Else
                    ' Non-date values have embedded quotes doubled so they stay inside the field,
                    ' so ab"c becomes ab""c.
                    tValue = OverrideNull(item(section("dataField")))
                    tValue = tValue.Replace("""", """""")
                    csv.Append(tValue)
                End If
                If count < total_fields Then
                    csv.Append(Chr(34) & "," & Chr(34))
                Else
                    csv.Append(Chr(34))
                End If
                count = count + 1
            Next
            csv.append(vbCrLf)
        Next
        Return csv
    End Function
    ''' <summary>
    ''' Returns "" for Nothing, DBNull or non-numeric input. The "n" format adds group separators
    ''' and exactly Decimals digits, so 1234.5 gives 1,234.50 in a culture that uses a comma for
    ''' grouping and a point for decimals.
    ''' </summary>
    Public Function FormatNumber(ByVal Val As Object, ByVal Culture As Integer, Optional ByVal Decimals As Short = 2) As String
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Not IsNumeric(Val) Then Return ""

        ci(Culture).NumberFormat.NumberDecimalDigits = Decimals
        Return CDbl(Val).ToString("n", ci(Culture))
    End Function
    ''' <summary>
    ''' Blank address lines are dropped, and each kept line ends with CRLF. The comma after the city
    ''' appears only when state or zip is non-blank. For example, "1 Main St", "", "",
    ''' "Springfield", "IL", "62701" gives two lines: "1 Main St" and "Springfield, IL 62701".
    ''' </summary>
    Public Function FormatAddress(ByVal sAddr1 As Object, ByVal sAddr2 As Object, ByVal sAddr3 As Object, ByVal sCity As Object, ByVal sState As Object, ByVal SZip As Object, Optional ByVal sCountry As Object = "") As String
        Dim sAddress As String = ""
        If Len(sAddr1.ToString.Trim) > 0 Then sAddress = sAddr1.ToString.Trim & vbCrLf
        If Len(sAddr2.ToString.Trim) > 0 Then sAddress &= sAddr2.ToString.Trim & vbCrLf
        If Len(sAddr3.ToString.Trim) > 0 Then sAddress &= sAddr3.ToString.Trim & vbCrLf
        sAddress &= sCity.ToString.Trim
        If Len(sState.ToString.Trim & SZip.ToString.Trim) > 0 Then sAddress &= ", "
        sAddress &= sState.ToString.Trim & " " & SZip.ToString.Trim
        ' The country goes on its own line and, unlike the other parts, is not trimmed.
        If sCountry.ToString.Length > 0 Then
            sAddress &= vbCrLf & sCountry
        End If
        ' VB does not treat backslash escapes in string literals, so this turns literal
        ' backslash-r-backslash-n text inside the parts into a real CRLF.
        sAddress = Replace(sAddress, "\r\n", Chr(13) & Chr(10))
        Return sAddress
    End Function

    ''' <summary>
    ''' Works like FormatNumber with the "c" currency format. Any exception is logged and turned
    ''' into "".
    ''' </summary>
    Public Function FormatCurrency(ByVal Val As Object, ByVal Culture As Integer, Optional ByVal Decimals As Short = 2) As String

        Try
            If IsNothing(Val) Then Return ""
            If IsDBNull(Val) Then Return ""
            If Not IsNumeric(Val) Then Return ""

            ci(Culture).NumberFormat.CurrencyDecimalDigits = Decimals
            Return CDbl(Val).ToString("c", ci(Culture))
        Catch ex As Exception
            logError("u.FormatCurrency error: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
        End Try

        Return ""
    End Function

    Public Function FormatDate(ByVal Val As Object, Optional ByVal Culture As Integer = -1, Optional ByVal iDateFormat As Integer = 0) As String
        'formats date to system format
        Try
            If IsNothing(Val) Then Return ""
            If IsDBNull(Val) Then Return ""
            If Not IsDate(Val) Then Return ""

            Dim dt As Date = CDate(Val)
            ' iDateFormat values other than 0, 1 or 2 leave the Select without returning, and the
            ' function then returns "".
            Select Case iDateFormat
                Case 0 'short date
                    Return Format(dt, ci(Culture).DateTimeFormat.ShortDatePattern)
                Case 1 'long date
                    Return Format(dt, ci(Culture).DateTimeFormat.LongDatePattern)
                Case 2 'SQL string, read by SQL Server in any culture
                    Return getSQLDate(dt)
            End Select
        Catch ex As Exception
            logError("u.FormatDate error: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Derives a month-and-day pattern by removing every "y" from the short date pattern and then
    ''' trimming one separator character from either end. For example, "M/d/yyyy" becomes "M/d/" and
    ''' then "M/d", and "yyyy-MM-dd" becomes "-MM-dd" and then "MM-dd".
    ''' </summary>
    Public Function FormatMonthDay(ByVal Val As Object, Optional ByVal iCultureIndex As Integer = -1) As String
        'formats date to system format
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Not IsDate(Val) Then Return ""

        If iCultureIndex = -1 Then
            If Not IsNothing(s) Then
                iCultureIndex = s.Culture
            End If
        End If

        Dim datetimeFormat As String = ci(iCultureIndex).DateTimeFormat.ShortDatePattern
        Dim DateSeparator As String = ci(iCultureIndex).DateTimeFormat.DateSeparator
        datetimeFormat = Replace(datetimeFormat, "y", "")
        If datetimeFormat.StartsWith(DateSeparator) Then
            datetimeFormat = datetimeFormat.Substring(1)
        End If
        If datetimeFormat.EndsWith(DateSeparator) Then
            datetimeFormat = datetimeFormat.Substring(0, datetimeFormat.Length - 1)
        End If
        Return Format(Val, datetimeFormat)
    End Function

    Public Function FormatDateTime(ByVal Val As Object, Optional ByVal Culture As Integer = -1) As String
        Dim dt As Date

        'formats date to system format
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Not IsDate(Val) Then Return ""

        dt = CDate(Val)
        ' Joins the short date and short time patterns with a single space.
        Return Format(dt, ci(Culture).DateTimeFormat.ShortDatePattern) & " " & Format(dt, ci(Culture).DateTimeFormat.ShortTimePattern)
    End Function

    Public Function FormatTime(ByVal Val As Object, Optional ByVal Culture As Integer = -1) As String
        Dim dt As Date

        'formats date to system format
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Not IsDate(Val) Then Return ""

        dt = CDate(Val)
        Return Format(dt, ci(Culture).DateTimeFormat.ShortTimePattern)
    End Function

    Public Function FormatISODate(ByVal value As DateTime, Optional ByVal includeTime As Boolean = True) As String
        ' Uses the same builder as FormatICSDate with "-" and ":" separators, so a time of 9:05
        ' becomes "T09:05:00Z" here but "T090500Z" in the ICS form.
        Return FormatICSDate(value, includeTime, "-", ":")
    End Function

    Public Function FormatICSDate(ByVal Value As DateTime, Optional ByVal IncludeTime As Boolean = True, Optional dateSep As String = "", Optional timeSep As String = "") As String
        Dim ret As String = ""
        ' A value equal to the 1900 sentinel returns "". The year is not zero-padded, while month,
        ' day, hour and minute are padded to two digits.
        If Value <> CDate("1/1/1900") Then
            ret = Value.Year & dateSep
            If Value.Month < 10 Then
                ret &= "0" & Value.Month & dateSep
            Else
                ret &= Value.Month & dateSep
            End If

            If Value.Day < 10 Then
                ret &= "0" & Value.Day
            Else
                ret &= Value.Day
            End If

            If IncludeTime Then
                ret &= "T"
                If Value.Hour < 10 Then
                    ret &= "0" & Value.Hour & timeSep
                Else
                    ret &= Value.Hour & timeSep
                End If

                If Value.Minute < 10 Then
                    ret &= "0" & Value.Minute & timeSep
                Else
                    ret &= Value.Minute & timeSep
                End If
                ' Seconds are always written as "00" and a Z is appended, whatever the value's own
                ' seconds or kind, because no time zone conversion is done here.
                ret &= "00Z"
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Parses the text in the selected culture and round-trips it through short date strings before
    ''' returning it as a string. On any parse failure, sErrMsg is passed to ErrorAdd when it is
    ''' non-empty, and the original text is returned unchanged.
    ''' </summary>
    Public Function ToSystemDate(ByVal sValue As String, Optional ByVal sErrMsg As String = "", Optional ByVal CultureIndex As Integer = -1) As String
        Dim ret As String
        Dim dt As Date
        If IsNothing(sValue) Then Return ""
        If IsDBNull(sValue) Then Return ""
        If Len(sValue) = 0 Then Return ""
        If CultureIndex = -1 Then
            If Not IsNothing(s) Then
                CultureIndex = s.Culture
            End If
        End If

        ' Culture ID 1033 is en-US.
        Dim uk As New System.Globalization.CultureInfo(1033)

        Try
            dt = DateTime.Parse(sValue, ci(CultureIndex)).ToShortDateString()
            dt = Convert.ToDateTime(dt, uk).ToShortDateString()
            ret = dt
        Catch ex As Exception
            If Len(sErrMsg) > 0 Then Me.ErrorAdd(sErrMsg)
            ret = sValue
        End Try

        Return ret
    End Function
    Public Function ToLocalDate(ByVal Val As Object, Optional ByVal CultureIndex As Integer = -1) As String
        Dim fmt As String
        'formats date to system format
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Len(Val) = 0 Then Return ""
        ' Non-date input is returned as given rather than as "".
        If Not IsDate(Val) Then
            Return Val
        End If

        ' If s is Nothing the index stays -1 and is passed on as is. This differs from
        ' ToLocalDateTime, which falls back to 1033 in that case.
        If CultureIndex = -1 Then
            If Not IsNothing(s) Then
                CultureIndex = s.Culture
            End If
        End If

        Dim dt As Date = CDate(Val)
        ' Any formatting error returns the original value instead of raising.
        Try
            Return Format(dt, ci(CultureIndex).DateTimeFormat.ShortDatePattern)
        Catch
            Return Val
        End Try
    End Function

    Public Function ToLocalDateTime(ByVal Val As String, Optional ByVal CultureIndex As Integer = -1) As String
        Dim fmt As String
        'formats date to system format
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Len(Val) = 0 Then Return ""
        If Not IsDate(Val) Then
            Return Val
        End If

        If CultureIndex = -1 Then
            If IsNothing(s) Then
                CultureIndex = 1033
            Else
                CultureIndex = s.Culture
            End If
        End If

        Dim dt As Date = CDate(Val)
        Try
            Return Format(dt, ci(CultureIndex).DateTimeFormat.ShortDatePattern & " " & ci(CultureIndex).DateTimeFormat.ShortTimePattern)
        Catch
            Return Val
        End Try
    End Function
#End Region

#Region "Helper Functions"
    ''' <summary>
    ''' On first use, loads all time zones into atzs and indexes them by Index in tzs, keeping the
    ''' first entry for a duplicate index. An unknown index returns dteTime unchanged. Daylight
    ''' saving is judged at dteTime itself.
    ''' </summary>
    Public Function ToUTCTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As DateTime
        Dim tz As Win32TimeZone
        If IsNothing(atzs) Then
            atzs = TimeZones.GetTimeZones
            For Each tz In atzs
                If Not tzs.ContainsKey(tz.Index) Then
                    tzs.Add(tz.Index, tz)
                End If
            Next
        End If

        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            Return dteTime
        End If

        Dim ret As DateTime = tz.ToUniversalTime(dteTime, tz.IsDaylightSavingTime(dteTime))
        tz = Nothing

        Return ret
    End Function

    ''' <summary>
    ''' year is ByRef, so a 0 passed in is replaced with the current year in the caller's variable.
    ''' The day before the first of the next month is the month's last day, so February of a leap
    ''' year gives 29. A month outside 1–12 makes the Date constructor throw.
    ''' </summary>
    Public Function LastDayOfMonth(ByVal month As Integer, Optional ByRef year As Integer = 0) As Integer
        If year = 0 Then year = Date.Today.Year
        Dim datInDate As Date = New Date(year, month, 1)
        datInDate = datInDate.AddMonths(1)

        Dim datOutDate As Date = datInDate.AddDays(-1)
        Return datOutDate.Day
    End Function

    ''' <summary>
    ''' fields is a comma-separated list of column names that is not trimmed, so "A, B" looks up "
    ''' B". Names that match no column, and DBNull values, are skipped. Each other value is replaced
    ''' in place with the result of ToLocalTime for the given index.
    ''' </summary>
    Public Sub RowToLocalTime(ByVal row As DataRow, ByVal fields As String, ByVal index As Long)
        Dim f As String
        Dim fs() As String
        fs = fields.Split(",")
        For Each f In fs
            If row.Table.Columns.Contains(f) Then
                If Not IsDBNull(row(f)) Then
                    row(f) = ToLocalTime(row(f), index, -1, #1/1/1900#, False)
                End If
            End If
        Next
    End Sub
#End Region

End Class
