''' <summary>
''' Flattens ML_Page into ML_Page_Array in document order. Slots run from 1 to ML_Page_Array_Count,
''' and slot 0 is never filled. Page_Pointer is a 1-based position and, between steps, rests on the
''' last character consumed.
''' </summary>
Public Class WBXMLParser
    'XML Lexer & Parser
    '
    Public Structure ML_Element
        Dim ML_Element_Type As ML_Element_Type
        Dim ML_Value As String
    End Structure
    Public ML_Element_Mode As ML_Element_Type

    Public ML_Page_Array_Count As Integer = 0
    ''' <summary>
    ''' Sized while the count is still 0, so the array starts with only slot 0.
    ''' </summary>
    Public ML_Page_Array(ML_Page_Array_Count) As ML_Element
    Public Page_Pointer As Integer = 0
    Public Current_Char As String
    Public ML_Page As String

    Enum ML_Element_Type
        Tag = 1
        Attribute_Name = 2
        Attribute_Value = 3
        Display_Text = 4
        CDATA = 5
        JavaScript = 6

    End Enum

    ''' <summary>
    ''' Page_Pointer and the array are not reset here. A second call on the same instance continues
    ''' from the old position and appends to the old elements.
    ''' </summary>
    Public Sub ML_Parse()
        'THIS SUB WOULD TAKE ML_PAGE AS INPUT AND WOULD CREATE THE ARRAY.
        If ML_Page = "" Then Exit Sub

        Trim_All_Control_Chars(ML_Page)
        ML_Page = Trim(ML_Page)
        ' Text is collected only in Display_Text mode, which Get_Tag sets, so characters before
        ' the first "<" are dropped.
        ML_Element_Mode = ML_Element_Type.Tag

        Do While Page_Pointer < Len(ML_Page)
            ' Advances before reading, which is why every handler leaves the pointer on the last
            ' character it consumed, usually the closing ">".
            Page_Pointer += 1
            Current_Char = Mid(ML_Page, Page_Pointer, 1)
            Select Case Current_Char
                Case "<" : Call Get_Tag()
                Case vbLf, vbCr, vbCrLf, vbTab
                Case Else
                    If ML_Element_Mode = ML_Element_Type.Display_Text Then 'IF ELEMENT IS A DISPLAY TEXT.
                        ' Runs of characters append to one text element. A new one starts only
                        ' after a non-text element.
                        If ML_Page_Array(ML_Page_Array_Count).ML_Element_Type <> ML_Element_Type.Display_Text Then
                            Add_New_Element(ML_Element_Type.Display_Text)
                        End If
                        ML_Page_Array(ML_Page_Array_Count).ML_Value += Current_Char
                    End If
            End Select
        Loop

        ' Starts at 0, and Trim turns the unfilled slot 0 into "".
        For i As Integer = 0 To ML_Page_Array_Count
            ML_Page_Array(i).ML_Value = Trim(ML_Page_Array(i).ML_Value)
        Next

    End Sub
    Sub Get_Past_Spaces()
        Do While Mid(ML_Page, Page_Pointer, 1) = " "
            Page_Pointer += 1
        Loop
    End Sub

    Sub Get_Tag()
        'HERE IS THE KEY METHODS OF THIS CLASS!
        'THIS SUB WOULD GET THE TAG AND ADD IT TO THE ALREADY CREATED ARRAY OF STRUCTURES.
        Dim value As String = ""
        Dim index As Integer
        ML_Element_Mode = ML_Element_Type.Tag
        ' Steps past "<" and any spaces, so "< / p >" still reads as the closing tag "/p".
        Page_Pointer += 1
        Get_Past_Spaces()
        Current_Char = Mid(ML_Page, Page_Pointer, 1)
        Select Case Current_Char
            Case "?"
                Add_New_Element(ML_Element_Type.CDATA)
                ' "<?" and "<!" are stored as CDATA with the leading "?" or "!" and without ">".
                ' The value ends at the first ">", even inside a comment, or at the end of the
                ' page when no ">" follows.
                index = InStr(Page_Pointer, ML_Page, ">")
                If index = 0 Then index = Len(ML_Page) + 1
                ML_Page_Array(ML_Page_Array_Count).ML_Value = Mid(ML_Page, Page_Pointer, (index - Page_Pointer))
                Page_Pointer = index
            Case "!"
                Add_New_Element(ML_Element_Type.CDATA)
                index = InStr(Page_Pointer, ML_Page, ">")
                If index = 0 Then index = Len(ML_Page) + 1
                ML_Page_Array(ML_Page_Array_Count).ML_Value = Mid(ML_Page, Page_Pointer, index - Page_Pointer)
                Page_Pointer = index
            Case "/"
                Page_Pointer += 1
                Get_Past_Spaces()
                Add_New_Element(ML_Element_Type.Tag)
                index = InStr(Page_Pointer, ML_Page, ">")
                If index = 0 Then index = Len(ML_Page) + 1
                ML_Page_Array(ML_Page_Array_Count).ML_Value = "/" & Trim(Mid(ML_Page, Page_Pointer, index - Page_Pointer))
                Page_Pointer = index
            Case Else
                Add_New_Element(ML_Element_Type.Tag)
                ' The name ends at a space, ">" or the end of the page, where Mid returns "".
                Do
                    ML_Page_Array(ML_Page_Array_Count).ML_Value &= Current_Char
                    Page_Pointer += 1
                    Current_Char = Mid(ML_Page, Page_Pointer, 1)
                Loop While ((Current_Char <> " ") And (Current_Char <> ">") And (Current_Char <> ""))
                If Current_Char = " " Then 'TAKE MULTIPLE SPACES AFTER TAG NAME, LIKE < elem      name = "value">
                    While Mid(ML_Page, Page_Pointer + 1, 1) = " "
                        Page_Pointer += 1
                    End While
                End If
                'TAKE CARE OF THE <XXX/> TAGS
                If Mid(ML_Page, Page_Pointer + 1, 1) = "/" And Mid(ML_Page, Page_Pointer + 2, 1) = ">" Then
                    ' Together with the name loop, both "<br/>" and "<br />" end as the value
                    ' "br/" with the pointer on ">".
                    ML_Page_Array(ML_Page_Array_Count).ML_Value &= "/"
                    Page_Pointer = Page_Pointer + 2
                    Current_Char = Mid(ML_Page, Page_Pointer, 1)
                End If
                ML_Page_Array(ML_Page_Array_Count).ML_Value = Trim(ML_Page_Array(ML_Page_Array_Count).ML_Value)
                value = ML_Page_Array(ML_Page_Array_Count).ML_Value
                ' Page_Pointer is on the last space before the attributes, which Get_Attributes
                ' reads as its first character.
                If Current_Char = " " Then Call Get_Attributes() 'SPACE MEANS THAT ATTRIBUTES ASSOCIATED WITH THIS TAG.
                ' The name is taken before Get_Attributes, so a script tag with attributes is
                ' still matched, case-insensitively.
                If StrComp(value, "script", CompareMethod.Text) = 0 Then 'IF IT MEETS SCRIPT TAG THEN THERE WOULD BE NO ATTRIBUTES.
                    Add_New_Element(ML_Element_Type.JavaScript)
                    index = InStr(Page_Pointer, ML_Page, "</script>", CompareMethod.Text)
                    If index > 0 Then
                        ' Stores the raw body between ">" and "</script>". The pointer is set just
                        ' before "<", so the main loop then reads "</script>" as the tag
                        ' "/script". With no closing tag, the element stays empty and scanning
                        ' goes on.
                        ML_Page_Array(ML_Page_Array_Count).ML_Value = Mid(ML_Page, (Page_Pointer + 1), (index - Page_Pointer - 1))
                        Page_Pointer = index - 1
                    End If
                End If
        End Select
        ML_Element_Mode = ML_Element_Type.Display_Text
    End Sub

    ''' <summary>
    ''' Works on a copy, MLa_Temp, from the space at Page_Pointer through the closing "&gt;". ql
    ''' indexes that copy from 1.
    ''' </summary>
    Public Sub Get_Attributes()
        'THIS WOULD MANAGE ALL ATTRIBUTES ASSOCIATED WITH TAG.
        Dim ch_char As String
        Dim attribute_length As Integer
        Dim index As Integer
        Dim quote_type As String
        Dim ql As Integer = 1
        Dim MLa_Temp As String = ""
        Dim x As Integer
        Dim quote_count As Integer = 0
        'Loop Thru Page Starting At The Pointer And See When The Attribute Section Ends (If It Ends)
        For x = Page_Pointer To ML_Page.Length()
            ch_char = Mid(ML_Page, x, 1)
            ' A double quote, or a single quote after "=", opens a value that only the same quote
            ' closes, so a ">" inside a quoted value does not end the section.
            If quote_count = 0 AndAlso (ch_char = Chr(34) Or (ch_char = "'" AndAlso Right(RTrim(Mid(ML_Page, Page_Pointer, x - Page_Pointer)), 1) = "=")) Then
                quote_type = ch_char
                quote_count = 1
            ElseIf quote_count > 0 And ch_char = quote_type Then
                quote_count = 0
            ElseIf ch_char = ">" And quote_count = 0 Then
                attribute_length = x - Page_Pointer + 1
                MLa_Temp = Mid(ML_Page, Page_Pointer, attribute_length)
                index = MLa_Temp.Length
                Exit For
            End If
        Next
        ' Leaves Page_Pointer on the closing ">". Example: a space at 10 and ">" at 25 give a
        ' length of 16 and a pointer of 25. If no ">" is found outside quotes, MLa_Temp
        ' stays "" and the length stays 0.
        Page_Pointer = Page_Pointer + (MLa_Temp.Length - 1)
        Do
            Select Case Current_Char
                Case " "
                    Do While Mid(MLa_Temp, (ql + 1), 1) = " "
                        ql = ql + 1
                    Loop
                    ql = ql + 1
                    Current_Char = Mid(MLa_Temp, ql, 1)
                    ' Get_Tag sets the text mode after return, so leaving here skips nothing it
                    ' needs.
                    If Current_Char = ">" Then Exit Sub
                    If Current_Char = "=" Then ql = ql - 1 : Exit Select
                    Add_New_Element(ML_Element_Type.Attribute_Name)
                    Do
                        ML_Page_Array(ML_Page_Array_Count).ML_Value = ML_Page_Array(ML_Page_Array_Count).ML_Value & (Mid(MLa_Temp, ql, 1))
                        ql = ql + 1
                        Current_Char = Mid(MLa_Temp, ql, 1)
                        'SPACE(FOR MULTIPLE SPACES), EQUAL TO(ATTR NAME IS FINISHED), CLOSING TAG
                    Loop While Not (Current_Char = "=" Or Current_Char = " " Or Current_Char = ">" Or ql > MLa_Temp.Length)
                    ' A trailing "/" read as a name, as in <img src="a" />, is retyped to a Tag
                    ' element with the value "/".
                    If Current_Char = ">" And ML_Page_Array(ML_Page_Array_Count).ML_Value = "/" Then 'BECAUSE OF USING </script> TAG OR <br/>
                        ML_Page_Array(ML_Page_Array_Count).ML_Element_Type = ML_Element_Type.Tag
                    End If
                    ' Steps back so the increment at the bottom of the loop lands on the character
                    ' that ended the name.
                    ql = ql - 1
                Case "="
                    Add_New_Element(ML_Element_Type.Attribute_Value)
                    ql = ql + 1
                    Do While Mid(MLa_Temp, ql, 1) = " " And Mid(MLa_Temp, ql + 1, 1) <> ">" And Mid(MLa_Temp, ql + 1, 1) <> "/"
                        ql = ql + 1
                    Loop


                    If Mid(MLa_Temp, ql, 1) = Chr(34) Or Mid(MLa_Temp, ql, 1) = "'" Then
                        quote_type = Mid(MLa_Temp, ql, 1)
                        ql = ql + 1

                        ' Only the same quote kind closes the value, so "a'b" keeps the
                        ' apostrophe. The pointer is left on the closing quote.
                        index = InStr(ql, MLa_Temp, quote_type)
                        If index > ql Then
                            ML_Page_Array(ML_Page_Array_Count).ML_Value = (Mid(MLa_Temp, ql, (index - ql)))
                            ql = index
                        ElseIf index = ql Then
                            ML_Page_Array(ML_Page_Array_Count).ML_Value = ""

                        Else
                            ' With no closing quote, the value is the literal "ERROR.".
                            ML_Page_Array(ML_Page_Array_Count).ML_Value = ("ERROR.")
                        End If
                    Else
                        ' An unquoted value ends at a space, "/" or ">". Stepping back lets the
                        ' bottom of the loop handle that character, so a "/" becomes its own Tag
                        ' element.
                        quote_type = (" ")
                        Do
                            ML_Page_Array(ML_Page_Array_Count).ML_Value = ML_Page_Array(ML_Page_Array_Count).ML_Value & Mid(MLa_Temp, ql, 1)
                            ql = ql + 1
                            Current_Char = Mid(MLa_Temp, ql, 1)
                        Loop Until Current_Char = quote_type Or Current_Char = "/" Or Current_Char = ">"
                        ql = ql - 1
                    End If
                Case "/"
                    Add_New_Element(ML_Element_Type.Tag)
                    ML_Page_Array(ML_Page_Array_Count).ML_Value = "/"
                Case Else
            End Select
            ql = ql + 1
            Current_Char = Mid(MLa_Temp, ql, 1)
        Loop Until ql >= attribute_length
        ML_Element_Mode = ML_Element_Type.Display_Text
    End Sub

    Public Sub Add_New_Element(ByVal Element_Type As ML_Element_Type)
        ' Only once the count is above 1: the last element is trimmed unless it is text, and an
        ' empty or all-space text element is retyped and reused instead of adding a slot. Text
        ' with content keeps its spaces until ML_Parse trims at the end.
        If ML_Page_Array_Count > 1 Then 'THIS WOULD TRIM DISPLAY TEXT BUT NOT ATTRIBUTES. (SPACES BEFORE AND AFTER TEXTS).
            If ML_Page_Array(ML_Page_Array_Count).ML_Element_Type <> ML_Element_Type.Display_Text Then 'TRIM ALL BUT DISP. TXTS.
                ML_Page_Array(ML_Page_Array_Count).ML_Value = Trim(ML_Page_Array(ML_Page_Array_Count).ML_Value)
            Else 'ONLY TRIM FOR DISP. TEXTS. IF IT IS ONLY SPACE OR EMPTY, ADD ELEM. AS EMPTY TAG.
                Dim result As String = Trim(ML_Page_Array(ML_Page_Array_Count).ML_Value)
                If result = "" Then
                    ML_Page_Array(ML_Page_Array_Count).ML_Value = ""
                End If
            End If
            If ML_Page_Array(ML_Page_Array_Count).ML_Value = "" And
                ML_Page_Array(ML_Page_Array_Count).ML_Element_Type = ML_Element_Type.Display_Text Then
                'DEL LAST SPACE ELEMENT.
                ML_Element_Mode = Element_Type
                ML_Page_Array(ML_Page_Array_Count).ML_Element_Type = ML_Element_Mode
                Exit Sub
            End If
        End If
        ML_Element_Mode = Element_Type
        ML_Page_Array_Count = ML_Page_Array_Count + 1
        ' Grows by one slot per element, keeping the existing elements.
        ReDim Preserve ML_Page_Array(ML_Page_Array_Count)
        ML_Page_Array(ML_Page_Array_Count).ML_Element_Type = ML_Element_Mode
    End Sub
    ''' <summary>
    ''' Line breaks are removed, not replaced by a space, so "a" &amp; vbLf &amp; "b" becomes "ab".
    ''' Tabs become spaces.
    ''' </summary>
    Public Sub Trim_All_Control_Chars(ByRef ml_string As String)
        Debug.Print(CStr(ml_string.Length))
        ml_string = Replace(ml_string, Chr(10), "") 'remove line feeds
        ml_string = Replace(ml_string, Chr(11), "") 'remove vertical tabulations
        ml_string = Replace(ml_string, Chr(12), "") 'remove form feeds
        ml_string = Replace(ml_string, Chr(13), "") 'remove carriage returns
        ml_string = Replace(ml_string, Chr(9), " ") 'replace tabulations with spaces
        Debug.Print(CStr(ml_string.Length))
    End Sub
    ''' <summary>
    ''' Starts at 1 since slot 0 is never filled. With WriteToFile, each line is also appended to a
    ''' fixed file that is not cleared first, so repeated calls accumulate.
    ''' </summary>
    Public Sub Debug_Print_Array(Optional ByVal WriteToFile As Boolean = False)
        For i As Integer = 1 To ML_Page_Array_Count
            If WriteToFile Then
                If ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Attribute_Name Then
                    My.Computer.FileSystem.WriteAllText("c:\txt", i & ":  " & vbTab & ML_Page_Array(i).ML_Element_Type.ToString & "  " & vbTab & ML_Page_Array(i).ML_Value & vbCrLf, True)
                ElseIf ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Attribute_Value Then
                    My.Computer.FileSystem.WriteAllText("c:\txt", i & ":  " & vbTab & ML_Page_Array(i).ML_Element_Type.ToString & " " & vbTab & ML_Page_Array(i).ML_Value & vbCrLf & vbCrLf, True)
                ElseIf ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Display_Text Then
                    My.Computer.FileSystem.WriteAllText("c:\txt", i & ": " & " " & ML_Page_Array(i).ML_Element_Type.ToString & vbCrLf & vbCrLf & ML_Page_Array(i).ML_Value & vbCrLf & vbCrLf, True)
                Else
                    My.Computer.FileSystem.WriteAllText("c:\txt", i & ": " & " " & ML_Page_Array(i).ML_Element_Type.ToString & " " & ML_Page_Array(i).ML_Value & vbCrLf, True)
                End If
            End If
            If ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Attribute_Name Then
                Debug.Print(i & ":  " & vbTab & ML_Page_Array(i).ML_Element_Type.ToString & "  " & vbTab & ML_Page_Array(i).ML_Value)
            ElseIf ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Attribute_Value Then
                Debug.Print(i & ":  " & vbTab & ML_Page_Array(i).ML_Element_Type.ToString & " " & vbTab & ML_Page_Array(i).ML_Value & vbCrLf)
            ElseIf ML_Page_Array(i).ML_Element_Type = ML_Element_Type.Display_Text Then
                Debug.Print(i & ": " & " " & ML_Page_Array(i).ML_Element_Type.ToString & vbCrLf & vbCrLf & ML_Page_Array(i).ML_Value & vbCrLf)
            Else
                Debug.Print(i & ": " & " " & ML_Page_Array(i).ML_Element_Type.ToString & " " & ML_Page_Array(i).ML_Value)
            End If
        Next
        Debug.Print("finished.")
    End Sub

End Class
