
''' <summary>
''' Converts between plain strings, hex text, Windows-1252 byte arrays and variable-length unsigned
''' integers, where each character carries seven value bits and a set high bit means more characters
''' follow. The shared helpers keep no state. The uintvar methods are instance methods because they
''' log through the Debugger field. Uintvar_Decode advances the caller's pointer, so repeated calls
''' read successive values from one packet string, and Uintvar_Encode produces the same character
''' form that the decoder reads.
''' </summary>
Public Class WBXMLToolbox
    Public Debugger As New WBXMLDebug("ToolBox Class")
    '
    Public Shared Function TransposeDigits(ByVal DigitStr As String) As String
        '****************************************************************************************
        'Moves the digits of the input string from the format :1,2,3,4 to 2,1,4,3.
        'This is required when a date is transmitted in SMS format - the characters
        'are presented in reverse nibble order.
        'E.g. 445566 is transmitted as 544665
        '****************************************************************************************
        Dim CurrentDigit As Integer
        Dim NewString As String

        NewString = ""
        ' Swaps each pair of characters, so "1234" becomes "2143"; the input must have an even
        ' length, or the last Substring call runs past the end.
        For CurrentDigit = 0 To DigitStr.Length - 1 Step 2
            NewString = NewString & DigitStr.Substring(CurrentDigit + 1, 1) & DigitStr.Substring(CurrentDigit, 1)
        Next
        Return NewString
    End Function
    '
    Public Shared Function Ascii_to_Hex(ByVal AcsiiString As String) As String
        Dim char_pos As Integer
        Dim hex_value As String
        Ascii_to_Hex = ""
        For char_pos = 1 To AcsiiString.Length
            ' Hex gives no leading zero, so a line feed gives "A", which PadLeft turns into "0A";
            ' "AB" as a whole becomes "4142".
            hex_value = Hex(Asc(Mid(AcsiiString, char_pos, 1)))
            Ascii_to_Hex = Ascii_to_Hex & hex_value.PadLeft(2, "0"c)
        Next
    End Function

    Public Shared Function Hex_to_Ascii(ByVal HexString As String) As String
        'Turns a string in format "4142 4344" into "ABCD"
        'Created 18 May 2007
        Dim char_pos As Integer
        Hex_to_Ascii = ""
        Try
            If HexString = "" Then Exit Function
            Dim temp_string As Integer = HexString.Length() Mod 2
            ' An odd-length input cannot be split into pairs, so it is returned unchanged.
            If temp_string > 0 Then Hex_to_Ascii = HexString : Exit Function
            For char_pos = 0 To HexString.Length - 1 Step 2
                ' Each pair is parsed as a hex literal, so "41" becomes 65 and then "A"; a pair
                ' that is not hex throws, and the empty Catch returns only the characters
                ' converted before it.
                Hex_to_Ascii = Hex_to_Ascii & Chr(CInt("&h" & HexString.Substring(char_pos, 2)))
            Next
        Catch ex As Exception

        End Try
    End Function
    '
    Public Shared Sub StrToByteArray(ByVal str As String, ByRef byte_Array As Byte())
        ' Code page 1252 maps each character to exactly one byte, matching ByteArrayToStr.
        Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        byte_Array = encoding.GetBytes(str)
    End Sub
    '
    Public Shared Function StrToByteArray(ByVal str As String) As Byte()
        Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        Return encoding.GetBytes(str)
    End Function
    '
    Public Shared Function ByteArrayToStr(ByRef byte_Array As Byte(), Optional ByVal Byte_Count As Integer = -1) As String
        'Converts a Byte_Array to a string. If Count_Bytes is not passed all bytes will be converted.
        Dim Ret As String = ""
        ' The default of -1 decodes the whole array; any other count decodes only that many bytes
        ' from index 0.
        If Byte_Count = -1 Then 'values must be between 0 - 255
            Ret = System.Text.Encoding.GetEncoding("Windows-1252").GetString(byte_Array)
        Else
            Ret = System.Text.Encoding.GetEncoding("Windows-1252").GetString(byte_Array, 0, Byte_Count)
        End If
        Return Ret
    End Function
    '
    Public Sub Uintvar_Decode(ByVal VariableString As String, ByRef packet_pointer As Integer, ByRef value As Integer)
        Dim y As Long
        Call Uintvar_Decode(VariableString, packet_pointer, y)
        ' CInt throws for decoded values above Integer.MaxValue, and that happens outside the Try
        ' of the Long overload.
        value = CInt(y)
    End Sub

    Public Sub Uintvar_Decode(ByVal VariableString As String, ByRef packet_pointer As Integer, ByRef value As Long)
        'Converts a VariableString into a Long integer
        Debugger.Debug_Info(1, "Decode_Uintvar. Starting", "")

        Dim MSB As Integer, current_value As Integer, length As Integer
        Dim current_bin_value As String, total_bin_value As String
        Dim current_int_value As Integer
        total_bin_value = "" : current_value = 0
        Try
            Do
                ' Mid is 1-based, so packet_pointer is a 1-based position and is left on the
                ' character after the last one read.
                current_int_value = Asc(Mid(VariableString, packet_pointer, 1))
                MSB = (current_int_value And &H80)
                current_value = (current_int_value And &H7F)
                current_bin_value = Convert.ToString(current_value, 2).PadLeft(7, "0"c)
                total_bin_value = total_bin_value & current_bin_value
                packet_pointer = packet_pointer + 1
            Loop While MSB > 0
            ' Characters &H81 &H00 give "0000001" and "0000000", which make 128, and the pointer
            ' moves on by 2; more than 32 bits overflow ToUInt32, which is logged, and value then
            ' keeps its old content.
            value = System.Convert.ToUInt32(total_bin_value, 2)
        Catch ex As Exception
            Debugger.Debug_Error(5, "Decode_Uintvar", Err.Number, Err.Description, "")
        End Try
        Debugger.Debug_Info(1, "Decode_Uintvar. Exiting.", "")
    End Sub
    Private Const c_0 As Char = "0"c
    Public Function Uintvar_Encode(ByVal Integer_Value As Long) As String
        '
        '  Uintvar max is 4,294,967,295 aka. 4Gb
        '

        Dim counter As Integer
        Dim Bin_Value As String
        Dim max_Uintvar_Value As Long = 4294967295  '4Gb
        Uintvar_Encode = ""
        Try
            ' Zero and values up to 127 fit in one character with the high bit clear.
            If Integer_Value = 0 Then
                Uintvar_Encode = Chr(0)
            ElseIf Integer_Value > 0 And Integer_Value <= 127 Then  ' 1 septet
                Uintvar_Encode = Chr(CInt(Integer_Value))
            ElseIf Integer_Value > 127 And Integer_Value <= max_Uintvar_Value Then
                Bin_Value = Convert.ToString(Integer_Value, 2)

                ' The value is padded with leading zeros to a multiple of 7 bits, so 128
                ' ("10000000") becomes 14 bits.
                If Bin_Value.Length Mod 7 > 0 Then
                    Bin_Value = Bin_Value.PadLeft(Bin_Value.Length + (7 - (Bin_Value.Length Mod 7)), c_0)
                End If
                ' Every group except the last gets the high bit set, so 128 encodes as &H81
                ' followed by &H00.
                For counter = 1 To Bin_Value.Length Step 7
                    If counter + 7 >= Bin_Value.Length Then
                        Uintvar_Encode = Uintvar_Encode & Chr((Convert.ToInt16(Mid(Bin_Value, counter, 7), 2)) And &H7F)
                    Else
                        Uintvar_Encode = Uintvar_Encode & Chr((Convert.ToInt16(Mid(Bin_Value, counter, 7), 2)) Or &H80)
                    End If
                Next
            Else
                ' Negative values and values above max_Uintvar_Value are encoded as Chr(0) and
                ' logged.
                Uintvar_Encode = Chr(0)
                Debugger.Debug_Info(5, "Uintvar_Encode. Unenable to encode number : " & Integer_Value.ToString, "")
            End If

        Catch ex As Exception
            Debugger.Debug_Error(5, "Uintvar_Encode", Err.Number, Err.Description, "")
        End Try

    End Function
    
End Class 'WBXML
