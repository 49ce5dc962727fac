Imports System.Web
Imports System.Text

Public Class WBXMLDebug

    Public Debug_Name As String = "Parent_Handling_Class"
    Public Debug_Level As Integer = 5   'New Value of Warning Level notifying to inform all info levels

    Public Const DebugStarting As String = ". Starting"
    Public Const DebugEnding As String = ". Exiting"

    Public Sub New(ByVal Call_Object_Name As String)
        Debug_Name = Call_Object_Name
        ' This replaces the field default of 5, so each instance writes messages of level 3 and
        ' above.
        Debug_Level = 3
    End Sub

#Region "Debug calls"

    'This method accepts a hex string and transfers it into a byte array. The array is then "Dumped" as a printed string to the debug display
    Public Sub HexDebug(ByVal hex_string As String)
        Dim i As Integer
        Dim X As Integer
        Dim textstring As Integer
        Dim hexstring As String
        Dim asciistring As String
        Dim output As String = ""

        Try
            'Show 16 Bytes per line ie ;

            'FF FF FF FF 00 00 00 00   ÿÿÿÿ....

            For X = 1 To Len(hex_string) Step 16

                ' The final row can be shorter than 16. For a 20-character string at X = 17,
                ' textstring = 3, so i runs 0 to 3 and covers characters 17 to 20.
                If Len(hex_string) - X < 16 Then
                    textstring = Len(hex_string) - X
                Else : textstring = 15
                End If

                hexstring = ""
                asciistring = ""

                For i = 0 To textstring
                    hexstring = hexstring & " " & HexPad(hex_string, i + X)
                    ' Character codes below 30 are shown as "." so control characters do not break
                    ' the text column.
                    If Asc(Mid(hex_string, i + X, 1)) < 30 Then
                        asciistring = asciistring & "."
                    Else
                        asciistring = asciistring & Mid(hex_string, i + X, 1)
                    End If

                    ' This adds a gap after the eighth character of each row in both columns.
                    If i = 7 Then
                        hexstring = hexstring & "    "
                        asciistring = asciistring & "    "
                    End If
                Next i

                output = output & hexstring & "    " & asciistring & vbCrLf

            Next X

            Debug_Info(5, ": " & vbCrLf & output)

        Catch
            Debug_Info(5, ": " & vbCrLf & output)
            Debug_Error(5, "HexDebug", Err.Number, Err.Description, "Error Source:" & Err.Source)
        End Try

    End Sub
    Public Function HexDebugReturn(ByVal hex_string As String) As String
        Dim i As Integer
        Dim X As Integer
        Dim textstring As Integer
        Dim hexstring As String
        Dim asciistring As String
        Dim output As String = ""

        Try
            'Show 16 Bytes per line ie ;

            'FF FF FF FF 00 00 00 00   ÿÿÿÿ....

            For X = 1 To Len(hex_string) Step 16

                If Len(hex_string) - X < 16 Then
                    textstring = Len(hex_string) - X
                Else : textstring = 15
                End If

                hexstring = ""
                asciistring = ""

                For i = 0 To textstring
                    hexstring = hexstring & " " & HexPad(hex_string, i + X)
                    ' Same layout rules as HexDebug: 16 characters per row, codes below 30 shown
                    ' as ".", and a gap after the eighth.
                    If Asc(Mid(hex_string, i + X, 1)) < 30 Then
                        asciistring = asciistring & "."
                    Else
                        asciistring = asciistring & Mid(hex_string, i + X, 1)
                    End If

                    If i = 7 Then
                        hexstring = hexstring & "    "
                        asciistring = asciistring & "    "
                    End If
                Next i

                output = output & hexstring & "    " & asciistring & vbCrLf

            Next X

            Return output

        Catch ex As Exception
            ' If an error occurs, the rows built so far are returned with a note instead of an
            ' exception.
            Debug_Error(5, "HexDebugReturn", Err.Number, Err.Description)
            Return output & vbCrLf & "Problem in the debug function. Can't decode the complete packet."
        End Try

    End Function
    Public Function HexPad(ByVal hex_string As String, ByVal position As Integer) As String
        'Takes and returns the hexpad of the supplied AscII string.
        'Basically it takes a Value and prepends a 0 if it is single digit to a two digit value. eg;

        '2 = 02
        '9 = 09
        'A = 0A
        'f = 0F

        '2A = 2A
        'A9 = A9

        Dim h As String = Hex(Asc(Mid(hex_string, position, 1)))
        ' Hex gives no leading zero, so a tab (code 9) becomes "9" and is padded to "09".
        If Len(h) < 2 Then h = "0" & h
        Return h
    End Function


    Public Sub Debug_Info(ByVal InfoLevel As Int16, ByVal InfoText As String, Optional ByVal InstanceName As String = "")
        ' Higher numbers are more severe. A message is written only when its level is at or above
        ' Debug_Level.
        If InfoLevel < Debug_Level Then Return
        Dim DebugText = Format$(Now, "HH:mm:ss dd/MM/yy") & vbTab & Debug_Name & " " & InstanceName & ": " & InfoText
        Debug.WriteLine(DebugText)
    End Sub
    Public Sub StrTOByteCharArray(ByVal str As String, ByRef byte_array() As Byte, ByRef char_array() As Char)
        'passes a string and strips it into a byte array and a char array
        'New the arrays are dimmed
        ReDim byte_array(str.Length + 1)
        ' The arrays are filled from index 1. For "AB" each array has 4 elements, with data at 1
        ' and 2, and index 0 and the last index left at default.
        ReDim char_array(str.Length + 1)
        Dim i As Integer
        For i = 1 To str.Length
            char_array(i) = CType(Mid(str, i, 1), Char)
            byte_array(i) = Asc(char_array(i))
        Next
    End Sub


    Public Sub Debug_Error(ByVal ErrorLevel As Int16, ByVal FunctionName As String, ByVal ErrorInteger As Integer, ByVal ErrorText As String, Optional ByVal AdditionalInfo As String = "")
        ' Messages are always logged at level 5, so they pass any Debug_Level up to 5.
        Debug_Info(5, "Error in function:" & FunctionName)
        Debug_Info(5, "Error Text:" & ErrorText)
        If AdditionalInfo <> "" Then Debug_Info(5, "Additional Info:" & AdditionalInfo)
    End Sub

#End Region

#Region "String Byte Conversion"

    Public Sub StrToByteArray(ByVal str As String, ByRef byte_Array() As Byte)
        Dim i As Integer
        'define (split) string into bytes
        ReDim byte_Array(str.Length - 1)
        For i = 0 To str.Length - 1
            byte_Array(i) = Asc(Mid(str, i + 1, 1))
        Next
    End Sub

    Public Function ByteArrayToStr(ByRef byte_Array() As Byte) As String
        Dim i As Integer
        Dim str As String
        str = ""
        ' An empty array has UBound -1 and returns "".
        For i = 0 To UBound(byte_Array)
            str = str & Chr(byte_Array(i))
        Next
        Return str
    End Function

#End Region

End Class
