''' <summary>
''' Names the report classes (004) pass to FormatDate for its date-format argument, and the amount
''' in words a printed check carries.
''' </summary>
Partial Public Class Utilities

    ''' <summary>Date formats of FormatDate: 0 is the culture's short date, 1 its long date.</summary>
    Public Enum DateType
        DateOnly = 0
        DateTimeShort = 0
    End Enum

    ''' <summary>Date formats of FormatDate, as the report conditions name them.</summary>
    Public Enum DateFormatEnum
        DateOnly = 0
    End Enum

    ''' <summary>Date formats of FormatDate; SQLString is the form SQL Server reads in any culture.</summary>
    Public Enum FormatDateTypes
        [Date] = 0
        SQLString = 2
    End Enum

    ''' <summary>
    ''' The amount as a check writes it: the whole units in English words and the cents as a
    ''' fraction, e.g. 1234.5 gives "One Thousand Two Hundred Thirty-Four and 50/100".
    ''' </summary>
    Public Function NumberToWords(ByVal amount As Double, Optional ByVal culture As Integer = -1) As String
        Dim cents As Long = CLng(Math.Round(Math.Abs(amount) * 100, MidpointRounding.AwayFromZero))
        Dim whole As Long = cents \ 100
        Dim words As String = If(whole = 0, "Zero", WholeNumberWords(whole))
        Return words & " and " & (cents Mod 100).ToString("00") & "/100"
    End Function

    Private Function WholeNumberWords(ByVal n As Long) As String
        Dim ones() As String = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Dim tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
        Dim scales() As String = {"", " Thousand", " Million", " Billion"}
        Dim parts As New List(Of String)
        Dim scale As Integer = 0
        Do While n > 0
            Dim group As Integer = CInt(n Mod 1000)
            If group > 0 Then
                Dim text As String = ""
                If group >= 100 Then text = ones(group \ 100) & " Hundred"
                Dim rest As Integer = group Mod 100
                If rest > 0 Then
                    Dim restText As String = If(rest < 20, ones(rest), tens(rest \ 10) & If(rest Mod 10 > 0, "-" & ones(rest Mod 10), ""))
                    text = (text & " " & restText).Trim()
                End If
                parts.Insert(0, text & scales(scale))
            End If
            n \= 1000
            scale += 1
        Loop
        Return String.Join(" ", parts)
    End Function

End Class
