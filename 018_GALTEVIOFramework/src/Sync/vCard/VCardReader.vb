' Turns one vCard text into a VCard in a single pass. ParseText unfolds continued lines, splits
' each line at its first colon into a name with parameters and a value, collects type parameters
' and the quoted-printable flag, decodes, and maps known names onto VCard fields. Unknown
' properties are skipped. The helpers keep no state.
Namespace Sync.vCard

    ''' <summary>
    ''' Reads the vCard text a SyncML device sends (2.1 or 3.0) into a VCard.
    ''' </summary>
    Public Class VCardReader

        ''' <summary>
        ''' Null or empty text gives a card with only defaults. A single-valued property seen twice
        ''' keeps the last value, while each EMAIL, TEL, ADR or URL line appends an entry.
        ''' </summary>
        Public Shared Function ParseText(text As String) As VCard
            Dim v As New VCard
            If String.IsNullOrEmpty(text) Then Return v

            ' Quoted-printable soft breaks and folded lines (a break followed by a blank) join
            ' their continuation.
            text = Regex.Replace(text, "=\r?\n", "")
            ' Runs after soft-break removal and drops a line break plus one leading blank, so
            ' "NOTE:ab\r\n cd" becomes "NOTE:abcd".
            text = Regex.Replace(text, "\r?\n[ \t]", "")

            For Each line As String In Regex.Split(text, "\r?\n")
                Dim colon As Integer = line.IndexOf(":"c)
                If colon <= 0 Then Continue For
                Dim parts As String() = line.Substring(0, colon).Split(";"c)
                Dim name As String = parts(0).ToUpperInvariant()
                ' A group prefix is dropped: "item1.EMAIL" reads as EMAIL.
                If name.Contains(".") Then name = name.Substring(name.LastIndexOf("."c) + 1)
                Dim value As String = line.Substring(colon + 1)

                Dim types As New List(Of String)
                Dim quoted As Boolean = False
                ' Parameters are uppercased. "TYPE=HOME,WORK" adds both HOME and WORK, a bare 2.1
                ' "HOME" adds HOME, and other name=value parameters such as CHARSET are ignored.
                For i As Integer = 1 To parts.Length - 1
                    Dim p As String = parts(i).ToUpperInvariant()
                    If p = "ENCODING=QUOTED-PRINTABLE" OrElse p = "QUOTED-PRINTABLE" Then
                        quoted = True
                    ElseIf p.StartsWith("TYPE=") Then
                        types.AddRange(p.Substring(5).Split(","c))
                    ElseIf Not p.Contains("=") Then
                        types.Add(p)
                    End If
                Next
                ' Decoding comes before SplitValue, so an encoded =3B splits fields just as a
                ' plain ";" does.
                If quoted Then value = QuotedPrintable.Decode(value)

                Dim fields As String() = SplitValue(value)
                Select Case name
                    Case "N"
                        v.Surname = Field(fields, 0)
                        v.GivenName = Field(fields, 1)
                        v.MiddleName = Field(fields, 2)
                        v.Prefix = Field(fields, 3)
                        v.Suffix = Field(fields, 4)
                    ' Single-text properties unescape the whole value, so a ";" in it stays as
                    ' text.
                    Case "FN" : v.FormattedName = Unescape(value)
                    ' UID, PRODID, EMAIL, TEL and URL values are only trimmed, never unescaped.
                    Case "UID" : v.Uid = value.Trim()
                    Case "PRODID" : v.ProdId = value.Trim()
                    Case "TITLE" : v.Title = Unescape(value)
                    Case "ROLE" : v.Role = Unescape(value)
                    Case "NOTE" : v.Note = Unescape(value)
                    Case "X-SPOUSE" : v.Spouse = Unescape(value)
                    Case "ORG"
                        v.Org = Field(fields, 0)
                        v.Department = Field(fields, 1)
                    Case "BDAY" : v.Birthday = ParseDate(value)
                    Case "X-ANNIVERSARY" : v.Anniversary = ParseDate(value)
                    Case "REV" : v.Rev = ParseDate(value)
                    Case "EMAIL"
                        v.Emails.Add(New EmailAddress With {.Address = value.Trim(), .Pref = types.Contains("PREF")})
                    Case "TEL"
                        Dim phone As New PhoneNumber With {.Number = value.Trim(), .Pref = types.Contains("PREF"), .HomeWorkTypes = HomeWork(types)}
                        For Each t As String In types
                            Dim flag As PhoneTypes
                            ' Each type string that parses as a PhoneTypes member, other than
                            ' VOICE_OR_CELL, is ORed in; strings that do not parse are skipped.
                            If [Enum].TryParse(t, flag) AndAlso flag <> PhoneTypes.VOICE_OR_CELL Then phone.PhoneTypes = phone.PhoneTypes Or flag
                        Next
                        v.Phones.Add(phone)
                    Case "ADR"
                        ' Fields follow the ADR order of the vCard value; a line with fewer than
                        ' seven fields leaves the rest as "".
                        v.Addresses.Add(New Address With {.POBox = Field(fields, 0), .Ext = Field(fields, 1), .Street = Field(fields, 2),
                            .Locality = Field(fields, 3), .Region = Field(fields, 4), .Postcode = Field(fields, 5), .Country = Field(fields, 6),
                            .HomeWorkType = HomeWork(types)})
                    Case "URL"
                        v.URLs.Add(New URL With {.Address = value.Trim(), .HomeWorkTypes = HomeWork(types)})
                End Select
            Next
            Return v
        End Function

        ''' <summary>
        ''' HOME is checked first, so types holding both HOME and WORK give HOME.
        ''' </summary>
        Private Shared Function HomeWork(types As List(Of String)) As HomeWorkTypes
            If types.Contains("HOME") Then Return HomeWorkTypes.HOME
            If types.Contains("WORK") Then Return HomeWorkTypes.WORK
            Return HomeWorkTypes.None
        End Function

        ''' <summary>
        ''' Splits a structured value on ";" that is not escaped.
        ''' </summary>
        Private Shared Function SplitValue(value As String) As String()
            Dim list As New List(Of String)
            ' The lookbehind keeps "\;" inside a field: "Doe;John\;Jr" gives "Doe" and "John;Jr"
            ' after Unescape.
            For Each s As String In Regex.Split(value, "(?<!\\);")
                list.Add(Unescape(s))
            Next
            Return list.ToArray()
        End Function

        Private Shared Function Field(fields As String(), index As Integer) As String
            If index < fields.Length Then Return fields(index)
            Return ""
        End Function

        Private Shared Function Unescape(s As String) As String
            ' Turns the escapes \n and \N into CRLF, and \; \, \\ into their plain characters.
            Return s.Replace("\n", vbCrLf).Replace("\N", vbCrLf).Replace("\;", ";").Replace("\,", ",").Replace("\\", "\")
        End Function

        ''' <summary>
        ''' Dates come as yyyyMMdd or yyyy-MM-dd, optionally with a time; an unreadable date is
        ''' DateTime.MinValue.
        ''' </summary>
        Private Shared Function ParseDate(value As String) As DateTime
            Dim formats As String() = {"yyyyMMdd", "yyyy-MM-dd", "yyyyMMddTHHmmssZ", "yyyyMMddTHHmmss", "yyyy-MM-ddTHH:mm:ssZ", "yyyy-MM-ddTHH:mm:ss"}
            Dim d As DateTime
            ' A date-only value gets midnight. AssumeUniversal with AdjustToUniversal reads a
            ' value without a zone as UTC and returns it unshifted with Kind Utc, so "19800115"
            ' gives 15 January 1980 00:00 UTC.
            If DateTime.TryParseExact(value.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, d) Then Return d
            Return DateTime.MinValue
        End Function

    End Class

End Namespace
