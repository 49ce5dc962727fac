' Holds the WBXML decoder's token-reading loop and the encoder helpers that turn text content into
' inline strings, entities, variables and string-table references. Decoding moves a shared 1-based
' pointer (Global_WBXML_Pointer) through Global_EncodedString with Get_Next_Byte and appends
' indented XML to Global_DecodedString. Decode_Tags dispatches each byte to the string, entity,
' string-table, variable, opaque and tag handlers, and hands attribute lists to Decode_Attributes
' and Decode_Attribute_Values until an END byte (&H01). Encoding passes text through
' Encode_Variables, which splits out $ variables and recurses, and then through Encode_Entities,
' which splits out entities; Global_Use_String_Table chooses between inline and table-referenced
' output. Most failures are caught and recorded in Global_Error_Code and Global_Error_String or
' reported through Debugger rather than rethrown.
Imports System.Text
Imports System.Collections.Generic
Partial Public Class WBXMLCoder

#Region "Declarations"
    ''' <summary>
    ''' Receives the parse-error and exception reports written by the decoding methods below.
    ''' </summary>
    Dim Debugger As WBXMLDebug

    ''' <summary>
    ''' When True, the encoders emit string-table codes (&amp;H80 to &amp;H83 followed by what
    ''' String_Table returns) instead of zero-terminated inline strings.
    ''' </summary>
    Dim Global_Use_String_Table As Boolean
    ''' <summary>
    ''' Raw decoder string table. String_Table_Ref reads entries from it by 0-based offset, and when
    ''' it is empty every reference resolves to "".
    ''' </summary>
    Dim Global_Decoder_String_Table As String

#End Region

#Region "Decoder"
#Region "Declared Items"

#End Region

#Region "Global Functions"

    ''' <summary>
    ''' Runs after an &amp;HC3 byte. SI and EMN documents treat the opaque block as a date-time, and
    ''' SyncML checks whether "devinf" occurs in the 20 characters ending just past the current read
    ''' position to detect embedded device information. All other types read the block as plain
    ''' characters.
    ''' </summary>
    Private Sub Decode_Opaque_Data()
        Try
            Select Case Global_XML_Type
                Case DTD_Class.enum_XML_Type.SI_1_0, DTD_Class.enum_XML_Type.EMN_1_0
                    Decode_Opaque_DateTime()
                Case DTD_Class.enum_XML_Type.SyncML_1_0, DTD_Class.enum_XML_Type.SyncML_1_1, DTD_Class.enum_XML_Type.SyncML_1_2
                    ' Substring starts at 0-based index 1 with the pointer as its length, so it
                    ' throws when the pointer nears the end of the input; the Catch below then
                    ' records error 10.
                    If Right(Global_EncodedString.Substring(1, Global_WBXML_Pointer), 20).Contains("devinf") Then
                        Decode_Embedded_DevInf()
                    Else
                        Decode_Opaque_Data_String()
                    End If
                Case Else
                    Decode_Opaque_Data_String()
            End Select
        Catch ex As Exception
            Global_Error_Code = 10
            Global_Error_String = "Decode_Opaque_Data: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reads a single length byte L and then L bytes, each turned into a character with Chr, and
    ''' writes them as one indented line. For example, bytes 03 41 42 43 give "ABC". A length of 0
    ''' writes an empty indented line.
    ''' </summary>
    Private Sub Decode_Opaque_Data_String()
        Try
            Dim L As Byte
            Dim I As Integer
            Dim Raw As String = ""
            ' The length is one byte, not a multi-byte integer, so at most 255 characters are read
            ' here.
            L = Get_Next_Byte(Global_EncodedString)
            For I = 1 To L
                Raw = Raw & Chr(Get_Next_Byte(Global_EncodedString))
            Next I
            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & Raw & vbCrLf)
        Catch ex As Exception
            Global_Error_Code = 11
            Global_Error_String = "Decode_Opaque_Data_String: " & ex.Message
        End Try
    End Sub

    Partial Private Structure strut_Tag_Stack_Pointers
        Dim Tag_Pointers() As Integer
        Dim Tag_Descriptions() As String
        Dim Code_Pages() As Byte
        Dim Count As Integer
    End Structure

#End Region

#End Region

#Region "Encoder"
#Region "Encode Datetime"
    ''' <remarks>This encodes a string of digits, packing two numerals into each byte.</remarks>
    Private Sub Encode_DateTime(ByVal DateTimeStr As String, ByRef Byte_Array() As Byte)
        ' Keeps only the single characters that IsNumeric accepts. For example,
        ' "2011-06-30T00:00:00Z" becomes "20110630000000".
        Try
            Dim Pos As Integer
            Dim temp As String = ""
            For Pos = 1 To DateTimeStr.Length
                If IsNumeric(Mid(DateTimeStr, Pos, 1)) Then
                    temp = temp & Mid(DateTimeStr, Pos, 1)
                End If
            Next Pos

            ' Pads an odd digit count so that every byte gets two digits.
            If temp.Length Mod 2 > 0 Then
                temp = temp & "0"
            End If
            ' Drops trailing "00" pairs, so "20110630000000" becomes "20110630". An all-zero input
            ' shrinks to "", and the loop stops because Right("", 2) is "".
            While Right(temp, 2) = "00"
                temp = temp.Substring(0, temp.Length - 2)
            End While
            ' Starting at -1 makes the first ReDim create index 0. The caller's array is resized
            ' to one byte per digit pair and is left untouched when no pairs remain.
            Dim Byte_Pointer As Integer = -1
            For Pos = 1 To temp.Length - 1 Step 2
                Dim b1, b2 As Byte
                Byte_Pointer = Byte_Pointer + 1
                ReDim Preserve Byte_Array(Byte_Pointer)
                ' Each digit is read as a hex nibble and packed high nibble first, so "20110630"
                ' gives bytes &H20 &H11 &H06 &H30.
                b1 = Val("&h" & Mid(temp, Pos, 1))
                b2 = Val("&h" & Mid(temp, Pos + 1, 1))
                Byte_Array(Byte_Pointer) = (b1 << 4) Or (b2 And &HF&)
            Next Pos
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Encode Variables"
    ''' <summary>
    ''' Finds the first $ and splits the text into what comes before it, the variable, and what
    ''' follows it. The before and after parts are encoded recursively and the three results are
    ''' concatenated into Encoded_String. Text with no $ goes straight to Encode_Entities.
    ''' </summary>
    Private Sub Encode_Variables(ByVal Str As String, ByRef Encoded_String As String)
        Dim Main_Var_Pos As Integer = 0
        Dim Close_Var_Pos As Integer = 0
        Dim Var_Text As String
        Dim Pre_Text As String = ""
        Dim Post_Text As String = ""
        Dim Pre_Processed_Text As String = ""
        Dim Post_Processed_Text As String = ""
        Dim Processed_Text As String
        Dim Processed_Post_Text As String = ""
        Dim Include_Preprocessed As Boolean = False
        Dim Include_Postprocessed As Boolean = False

        ' Numeric references to the dollar sign are turned into a literal $ first, so they are
        ' treated as variables.
        Str = Str.Replace("&#x24;", "$")
        Str = Str.Replace("&#36;", "$")

        ' InStr is 1-based and returns 0 when nothing is found.
        If InStr(Str, "$") > 0 Then
            'Command variable present
            Main_Var_Pos = InStr(Str, "$")
            ' "$$" is an escaped dollar sign and is handled in the Else branch below.
            If Mid(Str, Main_Var_Pos + 1, 1) <> "$" Then    'Dollar sign is not escaped.
                If Mid(Str, Main_Var_Pos + 1, 1) = "(" Then  'Command variable surrounded by brackets:
                    ' The search for ")" starts at the $, so the first ")" after it closes the
                    ' variable.
                    Close_Var_Pos = InStr(Main_Var_Pos, Str, ")")
                    If Close_Var_Pos = 0 Then Debug.Print("Got a problem here. str: " & Str)
                    ' Takes the text between "$(" and ")". For "$(user:e)", Close_Var_Pos is 9, so
                    ' the length is 9-1-2 = 6, giving "user:e".
                    Var_Text = Mid(Str, (Main_Var_Pos + 2), Close_Var_Pos - Main_Var_Pos - 2)

                    'check for encapsulation - escape, noesc, unesc
                    If InStr(Var_Text, ":") > 0 Then
                        ' The suffix checks ignore case, so ":E" and ":ESCAPE" also match. The
                        ' variable name is the text before the first colon.
                        If (Var_Text.EndsWith(":escape", StringComparison.CurrentCultureIgnoreCase) Or Var_Text.EndsWith(":e", StringComparison.CurrentCultureIgnoreCase)) Then
                            If Global_Use_String_Table Then
                                ' With the string table, byte &H80 (escape) is followed by
                                ' whatever Add_To_String_Table returns for the clarified name.
                                Processed_Text = Chr(&H80) & String_Table.Add_To_String_Table(Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)))
                            Else
                                ' "@" is byte &H40, the inline escape variable. It is
                                ' zero-terminated, as Decode_Tags and Decode_Attribute_Values
                                ' expect when they write ":escape)".
                                Processed_Text = "@" & Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)) & Chr(&H0)
                            End If
                        ElseIf (Var_Text.EndsWith(":unesc", StringComparison.CurrentCultureIgnoreCase) Or Var_Text.EndsWith(":U", StringComparison.CurrentCultureIgnoreCase)) Then
                            If Global_Use_String_Table Then
                                ' &H81 marks an unescaped variable held in the string table.
                                Processed_Text = Chr(&H81) & String_Table.Add_To_String_Table(Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)))
                            Else
                                ' "A" is byte &H41, the inline unescaped variable.
                                Processed_Text = "A" & Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)) & Chr(&H0)
                            End If
                        ElseIf (Var_Text.EndsWith(":noesc", StringComparison.CurrentCultureIgnoreCase) Or Var_Text.EndsWith(":N", StringComparison.CurrentCultureIgnoreCase)) Then
                            If Global_Use_String_Table Then
                                ' &H82 marks a no-escape variable held in the string table.
                                Processed_Text = Chr(&H82) & String_Table.Add_To_String_Table(Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)))
                            Else
                                ' "B" is byte &H42, the inline no-escape variable.
                                Processed_Text = "B" & Clarify_Variable(Mid(Var_Text, 1, InStr(Var_Text, ":", CompareMethod.Text) - 1)) & Chr(&H0)
                            End If
                        Else    'There is a colon, but it's not one of the variables we recognise.
                            ' The whole input, including any later $ or entities, is emitted as
                            ' one inline string (&H03 ... &H00) and nothing further is processed.
                            Encoded_String = Chr(&H3) & Str & Chr(&H0)
                            Return
                        End If
                    Else    '"just", noesc
                        ' A name with no colon is encoded exactly like ":noesc".
                        If Global_Use_String_Table Then
                            Processed_Text = Chr(&H82) & String_Table.Add_To_String_Table(Clarify_Variable(Var_Text))
                        Else
                            Processed_Text = "B" & Clarify_Variable(Var_Text) & Chr(&H0)
                        End If
                    End If

                Else    'Command variable NOT surrounded by brackets:
                    ' An unbracketed name ends at the next space. The space itself goes into
                    ' neither the name nor the following text: "$x y" gives name "x" and post text
                    ' "y".
                    Close_Var_Pos = InStr(Main_Var_Pos, Str, " ")
                    If Close_Var_Pos = 0 Then
                        'end of the string case.
                        Var_Text = Mid(Str, Main_Var_Pos + 1)
                        ' Setting the end to the string length means no post text is produced.
                        Close_Var_Pos = Str.Length
                    Else
                        Var_Text = Mid(Str, (Main_Var_Pos + 1), Close_Var_Pos - Main_Var_Pos - 1)
                    End If
                    ' The unbracketed form is always inline no-escape. It never uses the string
                    ' table and skips Clarify_Variable.
                    Processed_Text = "B" & Var_Text & Chr(&H0)
                End If
                'set processed text, pre- and post text.

                If Main_Var_Pos > 1 Then
                    ' Text before the $ contains no $, so its recursive call ends up in
                    ' Encode_Entities.
                    Include_Preprocessed = True
                    Pre_Text = Mid(Str, 1, (Main_Var_Pos - 1))
                End If
                ' Text after the variable may hold more variables and is encoded by the same
                ' recursion.
                If Close_Var_Pos < Str.Length Then
                    Post_Text = Mid(Str, (Close_Var_Pos + 1))
                    Include_Postprocessed = True
                End If
                'Process each part of the string
                If Include_Preprocessed Then
                    Encode_Variables(Pre_Text, Pre_Processed_Text)
                End If
                If Include_Postprocessed Then
                    Encode_Variables(Post_Text, Post_Processed_Text)
                End If
            Else    'Dollar sign is escaped
                If Main_Var_Pos > 1 Then Include_Preprocessed = True : Pre_Text = Mid(Str, 1, (Main_Var_Pos - 1))
                ' The escaped pair is written literally as an inline "$$" string. Close_Var_Pos
                ' points at the second $, so encoding resumes after it.
                Processed_Text = Chr(&H3) & "$$" & Chr(&H0)
                Close_Var_Pos = Main_Var_Pos + 1
                If Close_Var_Pos < Str.Length Then Include_Postprocessed = True : Post_Text = Mid(Str, (Close_Var_Pos + 1))
                'Process each part of the string
                If Include_Preprocessed Then
                    Encode_Variables(Pre_Text, Pre_Processed_Text)
                End If
                If Include_Postprocessed Then
                    Encode_Variables(Post_Text, Post_Processed_Text)
                End If
            End If
            'Build final product.
            Encoded_String = Pre_Processed_Text & Processed_Text & Post_Processed_Text
        Else
            'No variables found. Encode Entities
            Encode_Entities(Str, Encoded_String)
        End If

    End Sub

    ''' <summary>
    ''' Converts a variable name that is a single numeric character reference into that character.
    ''' </summary>
    Private Function Clarify_Variable(ByVal Variable As String) As String
        Dim R_Variable As String
        Dim Entity_Start_Pos As Integer = 0
        Dim Entity_End_Pos As Integer = 0
        'Change explicit numeric code wth embedded varibles to actual value.
        R_Variable = Variable
        ' Only a name that is exactly one numeric character reference, starting at the first
        ' character and ending at the last, is replaced; anything else is returned unchanged.
        ' Example: "&#x41;" reads "41" as hex and "&#65;" reads "65" as decimal, and both give
        ' "A".
        Entity_Start_Pos = InStr(Variable, "&#")
        If Entity_Start_Pos > 0 Then
            Entity_End_Pos = InStr(Entity_Start_Pos, Variable, ";")
            If Entity_End_Pos > 0 And Entity_End_Pos = Variable.Length And Entity_Start_Pos = 1 Then
                If Mid(Variable, 3, 1) = "x" Then
                    ' For "&#x41;", the end is 6 and the start is 1, so Mid takes 6-1-3 = 2
                    ' characters, "41". The decimal branch below takes 5-1-2 = 2 characters, "65",
                    ' from "&#65;". Only a lowercase "x" picks the hex branch.
                    R_Variable = Chr(Val("&h" & Mid(Variable, 4, Entity_End_Pos - Entity_Start_Pos - 3)))
                Else
                    R_Variable = Chr(Val(Mid(Variable, 3, Entity_End_Pos - Entity_Start_Pos - 2)))
                End If
            End If
        End If
        Return R_Variable
    End Function

#End Region

#Region "Encode Entities"
    ''' <summary>
    ''' Finds one entity, encodes the text before and after it recursively, and concatenates the
    ''' pieces. A string with no entity becomes an inline string or, with the string table, an
    ''' &amp;H83 reference. Named entities are tried first in Entities table order, then a decimal
    ''' numeric reference.
    ''' </summary>
    Private Sub Encode_Entities(ByVal Str As String, ByRef Encoded_String As String)
        Dim Entity_Pos As Integer
        Dim Entity_Found As Boolean = False
        Dim Entity_Search As String = ""
        Dim Multibyte_UintVar As Byte() = New Byte() {0}
        Dim Numeric_UintVar As Byte() = New Byte() {0}
        Dim Entity_Value_UintVar As Byte() = New Byte() {0}
        Dim Pre_Text, Post_Text As String
        Dim Pre_Processed_Text, Post_Processed_Text, Processed_Text As String
        Dim Processed_Post_Text As String = ""
        Dim Entity_Start_Pos As Integer = 0
        Dim Entity_Length As Integer = 0
        Dim Entity_End_Pos As Integer = 0
        Dim Include_Preprocessed As Boolean = False
        Dim Include_Postprocessed As Boolean = False
        Dim Numeric_Request As String = ""

        ' This is only a cheap filter: "&" and ";" may appear anywhere and in either order.
        If InStr(Str, "&") > 0 And InStr(Str, ";") > 0 Then
            'Entity might be present:
            For Entity_Pos = 1 To Entities.Count
                'Check Entity_Item against two textual representations. If no match then try the numeric representation.
                If InStr(Str, Entities.Entity_Full_Text(Entity_Pos), CompareMethod.Text) > 0 Then
                    'Full form found
                    Entity_Search = Entities.Entity_Full_Text(Entity_Pos)
                    ' The chosen entity is the first match in table order, not the leftmost in the
                    ' string. The split happens at its first occurrence, and the recursion handles
                    ' any later ones.
                    Entity_Found = True
                    ' The full and short forms of an entry produce the same encoded bytes.
                    Processed_Post_Text = Entities.Encoded_Entity(Entity_Pos)
                    Exit For
                ElseIf InStr(Str, Entities.Entity_Text(Entity_Pos), CompareMethod.Text) > 0 Then
                    'Short form found
                    Entity_Search = Entities.Entity_Text(Entity_Pos)
                    Entity_Found = True
                    Processed_Post_Text = Entities.Encoded_Entity(Entity_Pos)
                    Exit For
                End If
            Next Entity_Pos
            If Entity_Found = False Then      'Didn't find a (named) entity. Check for Unicode representation:
                'Check for the presence of a numeric entity:  &#...;
                If InStr(Str, "#") > 0 Then
                    ' The numeric candidate runs from the first & to the first ;. Only decimal
                    ' references pass IsNumeric: "&#x41;" leaves "x41" and is kept as text.
                    Entity_Search = Mid(Str, InStr(Str, "&"), InStr(Str, ";") - InStr(Str, "&") + 1)
                    ' For "&#65;", removing "#", "&" and ";" leaves "65", which passes IsNumeric.
                    Numeric_Request = Entity_Search
                    Numeric_Request = Numeric_Request.Replace("#", "")
                    Numeric_Request = Numeric_Request.Replace("&", "")
                    Numeric_Request = Numeric_Request.Replace(";", "").Trim
                    If IsNumeric(Numeric_Request) Then
                        Entity_Found = True
                        ' &H02 is the entity token that Decode_Entity reads back, followed by the
                        ' number as a multi-byte integer.
                        Processed_Post_Text = Chr(&H2) & Toolbox.Uintvar_Encode(Numeric_Request)
                    End If
                    Numeric_Request = ""
                End If
            End If
        End If
        If Entity_Found Then
            Entity_Length = Entity_Search.Length
            ' The position is located with the same case-insensitive comparison that found the
            ' entity, so Entity_Start_Pos is never 0 here.
            Entity_Start_Pos = InStr(Str, Entity_Search, CompareMethod.Text)
            ' The prefix contains no entity earlier in table order, but the recursion still checks
            ' it against the whole table.
            If Entity_Start_Pos > 1 Then Include_Preprocessed = True : Pre_Text = Mid(Str, 1, (Entity_Start_Pos - 1)) : Encode_Entities(Pre_Text, Pre_Processed_Text)
            If (Entity_Start_Pos + Entity_Length - 1) < Str.Length Then Include_Postprocessed = True : Post_Text = Mid(Str, Entity_Start_Pos + Entity_Length) : Encode_Entities(Post_Text, Post_Processed_Text)
            ' Processed_Text is Nothing when there is no prefix, and VB concatenation treats
            ' Nothing as "".
            If Include_Preprocessed Then Processed_Text = Pre_Processed_Text
            Processed_Text = Processed_Text & Processed_Post_Text
            If Include_Postprocessed Then Processed_Text = Processed_Text & Post_Processed_Text
            Encoded_String = Processed_Text
        Else
            'No entity present
            If Global_Use_String_Table = False Then
                ' &H03 starts an inline string and &H00 ends it. Decode_String reads it back.
                Encoded_String = Chr(&H3) & Str & Chr(&H0)
            Else
                ' Check_If_In_String_Table returning Str unchanged means the text is not in the
                ' table, so it is written inline. Any other result is appended after &H83 as the
                ' reference.
                Dim Return_Str As String = String_Table.Check_If_In_String_Table(Str).ToString
                If Str = Return_Str Then
                    Encoded_String = Chr(&H3) & Str & Chr(&H0)
                Else
                    Encoded_String = Chr(&H83) & Return_Str
                End If
            End If
        End If

    End Sub
#End Region

#End Region

#Region "Functions"

    ''' <summary>
    ''' The main decoding loop. The inner While reads tokens until an END byte, the end of input, or
    ''' an exception. Each exit closes the innermost open element by popping Open_Tags, restoring
    ''' its code page, reducing the indent and writing "&lt;/name&gt;". The outer Do stops when no
    ''' element is open. Truncated input therefore still gets a closing tag for every open element,
    ''' and an END with nothing open stops decoding.
    ''' </summary>
    Private Sub Decode_Tags()
        Dim Code_Page_Id, Token, Code As Byte
        Dim Encoded_Length As Integer
        Dim Next_Char As Byte
        Dim Open_Tags As New Stack(Of Tuple(Of String, Byte))
        Do
        Try
            While Global_WBXML_Pointer <= Len(Global_EncodedString)
                Next_Char = Get_Next_Byte(Global_EncodedString)

                'display text, string or reference:
                Select Case Next_Char
                    ' &H03 is an inline string, written on its own indented line.
                    Case &H3
                        Global_DecodedString.Append(Tab_Padding(Global_XML_Indent))
                        Decode_String()
                        Global_DecodedString.Append(vbCrLf)
                    Case &H2        'Entity
                        Global_DecodedString.Append(Tab_Padding(Global_XML_Indent))
                        ' Decode_Entity writes no line break, so any following text continues on
                        ' the same line.
                        Decode_Entity()
                    Case &H83       'String table reference:
                        ' The value after &H83 is a 0-based offset into the string table.
                        Encoded_Length = Decode_Length_Value()
                        Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & String_Table_Ref(Encoded_Length) & vbCrLf)
                    Case &H80       'compact variable
                        ' For the three WV-CSP types, &H80 is followed by one byte that is looked
                        ' up in attribute-value code page 0. Other types read a string-table
                        ' offset instead.
                        If Global_XML_Type = DTD_Class.enum_XML_Type.WV_CSP_1_1 Then
                            Next_Char = Get_Next_Byte(Global_EncodedString)
                            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & Attribute_Value_Tokens.Get(Next_Char, 0) & vbCrLf)
                        ElseIf Global_XML_Type = DTD_Class.enum_XML_Type.WV_CSP_1_2 Then
                            Next_Char = Get_Next_Byte(Global_EncodedString)
                            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & Attribute_Value_Tokens.Get(Next_Char, 0) & vbCrLf)
                        ElseIf Global_XML_Type = DTD_Class.enum_XML_Type.WV_CSP_1_3 Then
                            Next_Char = Get_Next_Byte(Global_EncodedString)
                            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & Attribute_Value_Tokens.Get(Next_Char, 0) & vbCrLf)
                        Else
                            Encoded_Length = Decode_Length_Value()
                            ' Unlike most branches, the table-referenced variable cases write no
                            ' line break after the variable.
                            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "$(" & String_Table_Ref(Encoded_Length) & ":escape)")
                        End If
                    Case &H82, &H81   'Content variables
                        Encoded_Length = Decode_Length_Value()
                        Select Case Next_Char
                            Case &H81       'compact variable
                                Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "$(" & String_Table_Ref(Encoded_Length) & ":unesc)")
                            Case &H82   'compact variable
                                Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "$(" & String_Table_Ref(Encoded_Length) & ")")
                        End Select
                    ' These bytes are matched before Case Else, so &H40 to &H42 are never treated
                    ' as tag bytes.
                    Case &H40, &H41, &H42   'Inline variables
                        Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "$(")
                        Decode_String()
                        Select Case Next_Char
                            Case &H40       'compact variable
                                Global_DecodedString.Append(":escape)")
                            Case &H41       'compact variable
                                Global_DecodedString.Append(":unesc)")
                            Case &H42       'compact variable
                                Global_DecodedString.Append(")")
                        End Select
                        Global_DecodedString.Append(vbCrLf)
                    Case &H0        'Switch code page
                        ' The page number is read as a length value and applies to both the global
                        ' tag page and the tag token table.
                        Encoded_Length = Decode_Length_Value()
                        Global_Tag_Code_Page = Encoded_Length
                        Tag_Tokens.Current_Code_Page = Encoded_Length
                    Case &HC3       'Opaque data
                        Decode_Opaque_Data()
                    Case Else
                        ' The low six bits select the tag. Code_Page_Id holds the content bit
                        ' (&H40) and Code holds the attribute bit (&H80). For example, &HC5 is tag
                        ' 5 with both attributes and content.
                        Token = Next_Char And &H3F
                        Code_Page_Id = Next_Char And &H40  'Content available
                        Code = Next_Char And &H80   'Attributes available
                        Dim Tag_Text As String = ""
                        If Next_Char = &H1 Then
                            'If END tag found, leave the current element
                            Exit While
                        Else
                            ' Token 4 is a literal tag whose name comes from the string table,
                            ' whatever the flag bits.
                            If Token = &H4 Then
                                Encoded_Length = Decode_Length_Value()
                                Tag_Text = String_Table_Ref(Encoded_Length)
                                Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "<" & Tag_Text)
                            Else
                                Tag_Text = Tag_Tokens.Get_Tag_Text(Token)
                                If Tag_Text = "" Then
                                    ' An unknown token is reported but still written as "<" with
                                    ' an empty name.
                                    Debugger.Debug_Info(1, "Decode_Tags function, Parse error, no tag found for Tag:" & Token, "")
                                End If
                                Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "<" & Tag_Text)
                            End If
                        End If

                        If Code > 0 Then   'Attributes are present. Process attributes until END of Code token (&H01)
                            ' Attributes follow the tag name and run until their own END byte,
                            ' before any content is read.
                            Decode_Attributes()
                        End If

                        If Code_Page_Id > 0 Then    'Tag content is present. Process content (sub elements) until END of Code token (&H01). Token id "4" is literal: no table references process as text.
                            Global_DecodedString.Append(">" & vbCrLf)
                            ' The code page is saved with the tag so that a page switch inside the
                            ' element is undone when it closes.
                            Dim Tag_Stack_Code_Page As Byte = Tag_Tokens.Current_Code_Page
                            Open_Tags.Push(New Tuple(Of String, Byte)(Tag_Text, Tag_Stack_Code_Page))
                            Global_XML_Indent += 1
                        Else
                            ' Without the content bit the element is self-closing and is never
                            ' pushed.
                            Global_DecodedString.Append("/>" & vbCrLf)
                        End If
                End Select
            End While
        Catch
            ' After an error, one open element is still closed and reading then resumes from the
            ' current pointer.
            Debugger.Debug_Error(5, "Decode_Tags", Err.Number, Err.Description, "")
        End Try
            If Open_Tags.Count = 0 Then Exit Do
            Dim Open_Tag As Tuple(Of String, Byte) = Open_Tags.Pop()
            Tag_Tokens.Current_Code_Page = Open_Tag.Item2
            Global_XML_Indent -= 1
            Global_DecodedString.Append(Tab_Padding(Global_XML_Indent) & "</" & Open_Tag.Item1 & ">" & vbCrLf)
        Loop
    End Sub

    ''' <summary>
    ''' Writes attributes into the open tag until an &amp;H01 byte or a recorded error. Each
    ''' attribute is a literal name (&amp;H04) or an attribute-start token, and
    ''' Decode_Attribute_Values supplies its value.
    ''' </summary>
    Private Sub Decode_Attributes()
        Dim Length_Code As Integer
        Dim Attribute_Name As String
        Dim Token_Char As Byte
        Try
            Token_Char = Get_Next_Byte(Global_EncodedString)
            'Is attribute coding through string table?
            While Token_Char <> &H1
                If Token_Char = &H83 Then
                    ' An &H83 reference here appends the table text directly, with no space or
                    ' "=".
                    Length_Code = Decode_Length_Value()
                    'Decode Value from String Table and add to data array
                    Attribute_Name = String_Table_Ref(Length_Code)
                    Global_DecodedString.Append(Attribute_Name)
                Else
                    'not string table coded value
                    'Get attribute values.
                    Select Case Token_Char
                        Case &H4
                            Length_Code = Decode_Length_Value()
                            Attribute_Name = String_Table_Ref(Length_Code)
                            Global_DecodedString.Append(" " & Attribute_Name & "=""")
                            Decode_Attribute_Values()
                            Global_DecodedString.Append(""""c)
                        Case &H0
                            'iterations through code pages
                            Token_Char = Get_Next_Byte(Global_EncodedString)
                            Global_Attribute_Code_Page = Token_Char
                        Case Else
                            Attribute_Name = Attribute_Start_Tokens.Get_Name(Token_Char, Global_Attribute_Code_Page)
                            If Attribute_Name = "" Then
                                Debugger.Debug_Info(1, "Decode_Attributes function, no attribute found for stringinput:" & Token_Char, "")
                            End If
                            ' Get_Value is the value prefix the start token carries. An empty
                            ' prefix means the whole value comes from the following value tokens.
                            If Attribute_Start_Tokens.Get_Value(Token_Char, Global_Attribute_Code_Page) = "" Then
                                Global_DecodedString.Append(" " & Attribute_Name & "=""")
                                Decode_Attribute_Values()
                                Global_DecodedString.Append(""""c)
                            Else
                                Global_DecodedString.Append(" " & Attribute_Name & "=""" & Attribute_Start_Tokens.Get_Value(Token_Char, Global_Attribute_Code_Page))
                                ' If the prefix leaves the output ending in a double quote, the
                                ' value is treated as already closed and no value tokens are read.
                                If Right(Global_DecodedString.ToString, 1) <> """" Then
                                    Decode_Attribute_Values()
                                    Global_DecodedString.Append(""""c)
                                End If
                            End If
                    End Select
                End If

                ' This read also picks up the byte that Decode_Attribute_Values stepped back over,
                ' such as the &H01 that ends the list.
                Token_Char = Get_Next_Byte(Global_EncodedString)
                If Global_Error_Code > 0 Then Exit While
            End While
        Catch
            Debugger.Debug_Error(5, "Decode_Attributes", Err.Number, Err.Description, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a WBXML multi-byte integer starting at the pointer. Bytes below 128 are complete
    ''' values and advance the pointer by one. A higher byte has the continuation bit set and is
    ''' handed to Toolbox.Uintvar_Decode together with the pointer.
    ''' </summary>
    Private Function Decode_Length_Value() As Integer
        Dim StringTableEncoding As Integer = 0
        Try
            ' Past the end of input, Mid returns "" and Asc throws. The exception is swallowed, so
            ' 0 is returned and the pointer stays where it was.
            StringTableEncoding = Asc(Mid(Global_EncodedString, Global_WBXML_Pointer, 1))
            If StringTableEncoding > 127 Then
                Toolbox.Uintvar_Decode(Global_EncodedString, Global_WBXML_Pointer, StringTableEncoding)
            Else
                Global_WBXML_Pointer += 1
            End If
        Catch ex As Exception

        End Try

        Return StringTableEncoding
    End Function

    ''' <summary>
    ''' Appends value tokens until it meets a byte it does not recognise. It steps the pointer back
    ''' over that byte so Decode_Attributes reads it next.
    ''' </summary>
    Private Sub Decode_Attribute_Values()
        Dim Encoded_Length As Byte, Encoded_Value As String, Next_Char As Byte
        Try
            Do While True
                Next_Char = Get_Next_Byte(Global_EncodedString)
                Select Case Next_Char
                    Case &H83   'String table reference:
                        ' String-table offsets here are read as a single byte, not with
                        ' Decode_Length_Value, so only offsets 0 to 255 can be expressed.
                        Encoded_Length = Get_Next_Byte(Global_EncodedString)
                        Encoded_Value = String_Table_Ref(Encoded_Length)
                        If Encoded_Value <> "" Then
                            Global_DecodedString.Append(Encoded_Value)
                        Else
                            ' A missing entry is written into the output as error text rather than
                            ' stopping the decode.
                            Global_DecodedString.Append("Decode_Value_Attributes error: string table entry referenced but invalid.")
                        End If
                    Case &H82, &H81, &H80   'Content variables
                        Encoded_Length = Get_Next_Byte(Global_EncodedString)
                        Encoded_Value = String_Table_Ref(Encoded_Length)
                        If Encoded_Value <> "" Then
                            Select Case Next_Char
                                Case &H80
                                    Global_DecodedString.Append("$(" & Encoded_Value & ":escape)")
                                Case &H81
                                    Global_DecodedString.Append("$(" & Encoded_Value & ":unesc)")
                                Case &H82
                                    Global_DecodedString.Append("$(" & Encoded_Value & ":noesc)")
                            End Select
                        Else
                            Global_DecodedString.Append("Decode_Value_Attributes error: string table entry referenced but invalid.")
                        End If
                    Case &H40, &H41, &H42   'Inline variables
                        Global_DecodedString.Append("$(")
                        ' Decode_String writes the name up to its zero byte, and the suffix then
                        ' closes the "$(".
                        Decode_String()
                        Select Case Next_Char
                            Case &H40       'compact variable
                                Global_DecodedString.Append(":escape)")
                            Case &H41       'compact variable
                                Global_DecodedString.Append(":unesc)")
                            Case &H42       'compact variable
                                Global_DecodedString.Append(":noesc)")
                        End Select
                    Case &H3        'Inline string
                        Decode_String()
                    Case &HC3       'Opaque data
                        Decode_Opaque_Data()
                    Case &H2        'Entity
                        Decode_Entity()
                    Case Else
                        'If in Wap specific language set, check tokens. If nothing found, then exit routine.
                        If Global_XML_Type <> DTD_Class.enum_XML_Type.WV_CSP_1_1 And _
                            Global_XML_Type <> DTD_Class.enum_XML_Type.WV_CSP_1_2 And _
                            Global_XML_Type <> DTD_Class.enum_XML_Type.WV_CSP_1_3 And _
                            Attribute_Value_Tokens.Get(Next_Char, 0) <> "" Then
                            Global_DecodedString.Append(Attribute_Value_Tokens.Get(Next_Char, 0))
                        Else
                            'No value found. Step back one byte.
                            Global_WBXML_Pointer -= 1
                            Exit Do
                        End If
                End Select
                If Global_Error_Code > 0 Then Exit Do
            Loop
        Catch
            Debugger.Debug_Error(5, "Decode_Value_Attributes", Err.Number, Err.Description, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes characters up to a zero byte. Get_Next_Byte returns 0 at the end of input, so an
    ''' unterminated string stops there instead of looping.
    ''' </summary>
    Private Sub Decode_String()
        Dim InlineString_Byte As Byte
        Try
            InlineString_Byte = Get_Next_Byte(Global_EncodedString)
            While InlineString_Byte <> &H0
                Global_DecodedString.Append(Chr(InlineString_Byte))
                InlineString_Byte = Get_Next_Byte(Global_EncodedString)
            End While
        Catch ex As Exception
            Debugger.Debug_Error(5, "Decode_String", Err.Number, Err.Description, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the character at the 1-based pointer as a byte and advances the pointer. When the
    ''' stream is empty or the pointer is past its end, it returns 0 and leaves the pointer
    ''' unchanged.
    ''' </summary>
    Private Function Get_Next_Byte(ByVal Packet_Stream As String) As Byte
        Dim Return_Value As Byte
        Try
            If Packet_Stream.Length > 0 And Global_WBXML_Pointer <= Packet_Stream.Length Then
                Return_Value = Asc(Mid(Packet_Stream, Global_WBXML_Pointer, 1))
                Global_WBXML_Pointer += 1
            End If
        Catch ex As Exception
            Global_Error_Code = 24
            Global_Error_String = "Get_Next_Char:" & ex.Message
            Debugger.Debug_Error(5, "Get_Next_Char", Err.Number, Err.Description, vbCrLf & "WBXML_Pointer:" & Global_WBXML_Pointer & vbCrLf & "Len(Packet_Stream):" & Len(Packet_Stream) & vbCrLf & "Packet_Stream:" & Packet_Stream & vbCrLf)
        End Try
        Return Return_Value
    End Function

    ''' <summary>
    ''' Returns the zero-terminated entry that starts at the 0-based offset idx, turning
    ''' &amp;H83-marked characters into entity names.
    ''' </summary>
    Private Function String_Table_Ref(ByVal idx As Integer) As String
        Dim Table_Value As String = ""
        Dim Value As Integer
        Try
            If Global_Decoder_String_Table = "" Then
                'No string table present
                Return ""
            End If
            ' Converts the WBXML 0-based offset to Mid's 1-based position. With table "abc" &
            ' Chr(0) & "def" & Chr(0) and idx 4, reading starts at position 5 and returns "def".
            idx += 1
            Value = Asc(Mid$(Global_Decoder_String_Table, idx, 1))
            While Value <> 0
                ' Byte 131 (&H83) in the table turns the next character into an entity name. An &
                ' must be followed by & or < to choose &amp; or &lt;. A following character not
                ' listed here adds nothing.
                If Value = 131 Then
                    idx += 1
                    Value = Asc(Mid$(Global_Decoder_String_Table, idx, 1))
                    Select Case Value
                        Case &H22
                            Table_Value &= "&quot;"
                        Case &H26
                            idx += 1
                            Value = Asc(Mid$(Global_Decoder_String_Table, idx, 1))
                            If Value = &H26 Then
                                Table_Value &= "&amp;"
                            ElseIf Value = &H3C Then
                                Table_Value &= "&lt;"
                            Else
                                Table_Value &= "&ERROR;"
                            End If
                        Case &H27
                            Table_Value &= "&apos;"
                        Case &H3E
                            Table_Value &= "&gt;"
                        Case &HA0
                            Table_Value &= "&nbsp;"
                        Case &HAD
                            Table_Value &= "&shy;"
                    End Select
                Else
                    Table_Value &= Mid$(Global_Decoder_String_Table, idx, 1)
                End If
                idx += 1
                Value = Asc(Mid$(Global_Decoder_String_Table, idx, 1))
            End While
        Catch
            ' An entry with no terminating zero runs off the end of the table, where Asc("")
            ' throws. The text collected so far is still returned after the report.
            Debugger.Debug_Error(5, "StringTableRef", Err.Number, Err.Description, "")
        End Try
        Return Table_Value
    End Function

    ' This function handles entities.
    Private Sub Decode_Entity()
        Dim Number, Value As Integer
        ' Runs after an &H02 byte and reads the entity number as a multi-byte integer.
        Toolbox.Uintvar_Decode(Global_EncodedString, Global_WBXML_Pointer, Number)
        ' Entity 38 is the same two-byte form used in the string table: a second & gives &amp; and
        ' < gives &lt;. Any other byte is written as &#38; and pushed back to be decoded as the
        ' next token.
        If Number = 38 Then 'second &, ampersand and other characters in Table as entities
            Value = Get_Next_Byte(Global_EncodedString)
            If Value = 38 Then ' & 
                Global_DecodedString.Append("&amp;")
            ElseIf Value = 60 Then '<
                Global_DecodedString.Append("&lt;")
            Else
                Global_DecodedString.Append("&#38;")
                Global_WBXML_Pointer -= 1
            End If
        Else
            ' Any other number is looked up directly in the Entities collection.
            Global_DecodedString.Append((Entities.Item(Number)))
        End If
    End Sub

    ''' <summary>
    ''' Returns x tab characters for indentation, or "" when x is zero or negative.
    ''' </summary>
    Private Function Tab_Padding(ByVal x As Integer) As String
        Dim y As String = ""
        Try
            For I As Integer = 1 To x
                y &= vbTab
            Next
        Catch
            Debugger.Debug_Error(5, "Tab_Padding", Err.Number, Err.Description, "")
        End Try
        Return y
    End Function

    ''' <summary>
    ''' Collects every attribute value and display text of the parsed markup, from index 1 to
    ''' Global_ML_Count, into the temporary string table and then trims it. Index 0 is not visited.
    ''' </summary>
    Private Sub String_Table_First_Pass()
        Dim Counter_Number As Integer
        For Counter_Number = 1 To Global_ML_Count
            If Global_ML_Array(Counter_Number).ML_Element_Type = WBXMLParser.ML_Element_Type.Attribute_Value Then
                String_Table.Add_To_Temp_String_Table(Global_ML_Array(Counter_Number).ML_Value)
            ElseIf Global_ML_Array(Counter_Number).ML_Element_Type = WBXMLParser.ML_Element_Type.Display_Text Then
                String_Table.Add_To_Temp_String_Table(Global_ML_Array(Counter_Number).ML_Value)
            End If
        Next Counter_Number
        String_Table.Trim_Temp_String_Table()
    End Sub

#End Region

End Class
