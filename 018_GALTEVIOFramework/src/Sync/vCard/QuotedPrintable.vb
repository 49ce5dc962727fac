Namespace Sync.vCard

    ''' <summary>
    ''' Quoted-printable text of UTF-8 bytes, as vCard 2.1 properties carry it.
    ''' </summary>
    Public Class QuotedPrintable

        ''' <summary>
        ''' Printable ASCII other than "=" stays as it is; every other byte becomes =XX. Nothing
        ''' gives "".
        ''' </summary>
        Public Shared Function Encode(s As String) As String
            If String.IsNullOrEmpty(s) Then Return ""
            Dim b As New StringBuilder
            For Each v As Byte In Encoding.UTF8.GetBytes(s)
                If v >= 33 AndAlso v <= 126 AndAlso v <> 61 Then
                    b.Append(ChrW(v))
                Else
                    b.Append("=" & v.ToString("X2"))
                End If
            Next
            Return b.ToString()
        End Function

        ''' <summary>
        ''' Turns =XX back into bytes and drops soft line breaks ("=" at the end of a line).
        ''' </summary>
        Public Shared Function Decode(s As String) As String
            If String.IsNullOrEmpty(s) Then Return ""
            s = s.Replace("=" & vbCrLf, "").Replace("=" & vbLf, "")
            Dim bytes As New List(Of Byte)
            Dim i As Integer = 0
            While i < s.Length
                Dim code As Integer
                If s(i) = "="c AndAlso i + 2 < s.Length AndAlso Integer.TryParse(s.Substring(i + 1, 2), Globalization.NumberStyles.AllowHexSpecifier, Nothing, code) Then
                    bytes.Add(CByte(code))
                    i += 3
                Else
                    bytes.AddRange(Encoding.UTF8.GetBytes(s(i).ToString()))
                    i += 1
                End If
            End While
            Return Encoding.UTF8.GetString(bytes.ToArray())
        End Function

    End Class

End Namespace
