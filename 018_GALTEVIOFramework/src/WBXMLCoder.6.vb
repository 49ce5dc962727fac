' Lookup tables for a WBXML coder: tag tokens, attribute-value tokens, attribute-start tokens
' (matched by name and value prefix), numeric character entities, and a string table with the
' reference that points into it. Every collection is 1-based, leaves slot 0 empty, and grows one
' element at a time with ReDim Preserve. The string table is built in two passes. First
' Add_To_Temp_String_Table counts how often each string occurs, and Trim_Temp_String_Table keeps
' only strings seen more than once. Then Check_If_In_String_Table hands out references, and
' Get_Table emits the length-prefixed table.
Imports System.Net.Mail
Imports System.DirectoryServices
Imports System.DirectoryServices.DirectoryEntry
Imports System.Array
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.Web
Partial Public Class WBXMLCoder
    'Define the enum values that define the WSP Security
    Public Enum enum_WSP_SEC
        ''' <summary>
        ''' The codes run consecutively from 0x80 to 0x84, with Not_Set in the slot after the four
        ''' named modes.
        ''' </summary>
        NETWPIN = &H80
        USERPIN = &H81
        USERNETWPIN = &H82
        USERPINMAC = &H83
        Not_Set = &H84
    End Enum

    'Declare the structures we will use in our process
    Partial Private Structure strut_Tag_Stack_Pointers
        ''' <summary>
        ''' Pushes onto three parallel arrays kept at the same length; Count is incremented first,
        ''' so the first push lands at index 1 and index 0 stays unused.
        ''' </summary>
        Public Sub Add(ByVal Tag_Pointer As Integer, ByVal Tag_Description As String, Optional ByVal Code_Page As Byte = 0)
            Count += 1
            ReDim Preserve Tag_Pointers(Count)
            ReDim Preserve Tag_Descriptions(Count)
            ReDim Preserve Code_Pages(Count)
            Tag_Pointers(Count) = Tag_Pointer
            Tag_Descriptions(Count) = Tag_Description
            Code_Pages(Count) = Code_Page
        End Sub
        ''' <summary>
        ''' Pops by shrinking all three arrays to the new Count, which discards the top entry from
        ''' each.
        ''' </summary>
        Public Sub PopOne()
            Count -= 1
            ReDim Preserve Tag_Pointers(Count)
            ReDim Preserve Tag_Descriptions(Count)
            ReDim Preserve Code_Pages(Count)
        End Sub
        ''' <summary>
        ''' Returns the tag pointer at the top of the stack, the element at index Count.
        ''' </summary>
        Public Function Current() As Integer
            Current = Tag_Pointers(Count)
        End Function
    End Structure

End Class

''' <summary>
''' Maps tag text to a single-byte token and a code page, and maps a token back to text within the
''' active code page.
''' </summary>
Friend Class Tag_Collection_Class
    Structure strut_Tag_Entry
        Dim Value As String
        Dim Hex_Value As Byte
        Dim Code_Page As Byte
    End Structure
    Public Tag_List() As strut_Tag_Entry
    Public Count As Integer
    ''' <summary>
    ''' Set by the caller before Get_Tag_Text, because the same token byte can name different tags
    ''' on different code pages.
    ''' </summary>
    Public Current_Code_Page As Byte

    Sub New()
        Count = 0
    End Sub
    ''' <summary>
    ''' Entries are appended in order, and the lookups below return the first match, so an earlier
    ''' entry hides any later duplicate.
    ''' </summary>
    Public Sub Add(ByVal Hex_Value As Byte, ByVal Tag_Text As String, Optional ByVal Code_Page As Byte = 0)
        Count += 1
        ReDim Preserve Tag_List(Count)
        Tag_List(Count).Hex_Value = Hex_Value
        Tag_List(Count).Value = Tag_Text
        Tag_List(Count).Code_Page = Code_Page
    End Sub
    ''' <summary>
    ''' The text match ignores case and searches all code pages; the matching entry's code page is
    ''' written back through Code_Page.
    ''' </summary>
    Public Function Item(ByVal Tag_Text As String, ByRef Code_Page As Byte) As Byte
        Dim I As Integer
        Dim Temp_Byte As Byte
        ' 255 is returned when no tag matches, and Code_Page is then left as the caller passed it.
        Temp_Byte = 255
        Tag_Text = Tag_Text.ToLower
        For I = 1 To Count
            If Tag_List(I).Value.ToLower = Tag_Text Then
                Temp_Byte = Tag_List(I).Hex_Value
                Code_Page = Tag_List(I).Code_Page
                Exit For
            End If
        Next I
        Item = Temp_Byte
    End Function
    ''' <summary>
    ''' A match needs both the token and Current_Code_Page to agree; if nothing matches the result
    ''' is an empty string.
    ''' </summary>
    Public Function Get_Tag_Text(ByVal Hex_Value As Byte) As String
        Dim I As Integer
        Dim Temp_String As String
        Temp_String = ""
        For I = 1 To Count
            If Tag_List(I).Hex_Value = Hex_Value And Tag_List(I).Code_Page = Current_Code_Page Then
                Temp_String = Tag_List(I).Value
                Exit For
            End If
        Next I
        Get_Tag_Text = Temp_String
    End Function

End Class

''' <summary>
''' Keeps attribute-value tokens in a separate list per code page, so the same byte can mean
''' different values on different pages.
''' </summary>
Friend Class Attribute_Value_Collection_Class
    Public Code_Page_Count As Integer
    Public Code_Page() As strut_Code_Page
    Structure strut_Code_Page
        Dim Attribute_Value_List() As strut_Attribute_Values
        Dim Count As Integer
    End Structure
    Structure strut_Attribute_Values
        Dim Value As String
        Dim Hex_Value As Byte
    End Structure

    ''' <summary>
    ''' Selecting a page above Code_Page_Count first grows the page array up to that page; any pages
    ''' skipped over start with Count 0.
    ''' </summary>
    Public Overloads Sub Add(ByVal Attribute_Value As String, ByVal Hex_Value As Byte, Optional ByVal Code_Page_Selected As Integer = 0)
        If Code_Page_Selected > Code_Page_Count Then
            Add_Code_Page(Code_Page_Selected)
        End If
        With Code_Page(Code_Page_Selected)
            .Count += 1
            ReDim Preserve .Attribute_Value_List(.Count)
            .Attribute_Value_List(.Count).Hex_Value = Hex_Value
            .Attribute_Value_List(.Count).Value = Attribute_Value
        End With
    End Sub

    'Get the Attribute Value from the code Page and Hex value Code
    Public Overloads Function [Get](ByVal Coded_Value As Byte, Optional ByVal Code_Page_Selected As Integer = 0) As String
        Dim ITEM As Integer
        [Get] = ""
        ' A page past the last one yields an error text rather than an empty string, which lets
        ' callers tell a missing page apart from a missing value.
        If Code_Page_Selected > Code_Page_Count Then
            [Get] = "Error: Code page not found for requested attribute."
            Exit Function
        End If
        With Code_Page(Code_Page_Selected)
            For ITEM = 1 To .Count
                If .Attribute_Value_List(ITEM).Hex_Value = Coded_Value Then
                    [Get] = .Attribute_Value_List(ITEM).Value
                    Exit For
                End If
            Next ITEM
        End With
    End Function

    'Get the Attribute Code from the Code page and the value code
    Public Overloads Function [Get](ByVal Value As String, Optional ByVal Code_Page_Selected As Integer = 0) As Byte
        Dim ITEM As Integer
        ' Lowercasing here and on each stored value makes the reverse lookup ignore case; 0 is
        ' returned for an unknown page or an unmatched value.
        Value = Value.ToLower
        [Get] = 0
        If Code_Page_Selected > Code_Page_Count Then
            Exit Function
        End If
        With Code_Page(Code_Page_Selected)
            For ITEM = 1 To .Count
                If .Attribute_Value_List(ITEM).Value.ToLower = Value Then
                    [Get] = .Attribute_Value_List(ITEM).Hex_Value
                    Exit For
                End If
            Next ITEM
        End With
    End Function

    ''' <summary>
    ''' Creates page 0 with an empty list, so Add and Get on the default page work without any
    ''' setup.
    ''' </summary>
    Sub New()
        Code_Page_Count = 0
        ReDim Code_Page(Code_Page_Count)
        Code_Page_Count = 0
        ReDim Preserve Code_Page(Code_Page_Count)
        Code_Page(Code_Page_Count).Count = 0
        ReDim Preserve Code_Page(Code_Page_Count).Attribute_Value_List(Code_Page(Code_Page_Count).Count)
    End Sub

    ''' <summary>
    ''' Code_Page_Count becomes the requested page number itself, because pages are indexed directly
    ''' rather than counted.
    ''' </summary>
    Private Sub Add_Code_Page(ByVal Page As Integer)
        Code_Page_Count = Page
        ReDim Preserve Code_Page(Code_Page_Count)
    End Sub
End Class

''' <summary>
''' Attribute-start tokens encode an attribute name, optionally together with a leading part of its
''' value; only the rest of the value then needs to be written out.
''' </summary>
Friend Class Attribute_Start_Value_Collection_Class
    Public Code_Page_Count As Integer
    Public Code_Page() As strut_Code_Page
    Structure strut_Code_Page
        Dim Attribute_Start_Value_Element() As strut_Attribute_Start_Value_Element
        Dim count As Integer
    End Structure
    Structure strut_Attribute_Start_Value_Element
        Dim Hex_Value As Byte
        Dim Attribute_Name As String
        Dim Attribute_Start_Value As String
    End Structure
    ''' <summary>
    ''' An empty Attribute_Start_Value marks a token that stands for the attribute name alone.
    ''' </summary>
    Public Sub Add(ByVal Attribute_Name As String, ByVal Attribute_Start_Value As String, ByVal Hex_Value As Byte, Optional ByVal Code_Page_Selected As Integer = 0)
        If Code_Page_Selected > Code_Page_Count Then
            Add_Code_Page(Code_Page_Selected)
        End If
        With Code_Page(Code_Page_Selected)
            .count += 1
            ReDim Preserve .Attribute_Start_Value_Element(.count)
            .Attribute_Start_Value_Element(.count).Hex_Value = Hex_Value
            .Attribute_Start_Value_Element(.count).Attribute_Name = Attribute_Name
            .Attribute_Start_Value_Element(.count).Attribute_Start_Value = Attribute_Start_Value
        End With
    End Sub

    Private Sub Add_Code_Page(ByVal Page As Integer)
        Code_Page_Count = Page
        ReDim Preserve Code_Page(Code_Page_Count)
    End Sub

    'Add an Attribute Start_Value to the Collection
    Public Sub AddH(ByVal Hex_Value As Byte, ByVal Attribute_Name As String, ByVal Attribute_Start_Value As String, Optional ByVal Code_Page_Selected As Integer = 0)
        ' Same as Add, only with the token given first.
        Add(Attribute_Name, Attribute_Start_Value, Hex_Value, Code_Page_Selected)
    End Sub

    ' Get the Attribute Start_Value from the Collection
    Public Function Item(ByVal Attribute_Name As String, ByVal Attribute_Value As String, ByRef New_Value As String, Optional ByRef Code_Page_Found As Integer = 0) As Byte
        ' Returns &HFF when nothing matches. New_Value receives the part of the value the token
        ' does not cover, and Code_Page_Found receives the page of the match.
        Dim Element_Index As Integer
        Dim START_CP As Integer
        Dim END_CP As Integer
        Dim CODE_PAGE_COUNTER As Integer
        ' With Code_Page_Found at 0 the pages are scanned upward from 0 to Code_Page_Count;
        ' otherwise the scan runs downward from the given page to 0.
        If Code_Page_Found = 0 Then
            START_CP = 1
            END_CP = Code_Page_Count
        Else
            START_CP = -1
            END_CP = 0
        End If
        Item = &HFF
        New_Value = Attribute_Value
        Element_Index = 1
        ' The scan continues after a match, so a later matching entry replaces Item and
        ' Code_Page_Found; only a match that uses up the whole value ends the search early.
        For CODE_PAGE_COUNTER = Code_Page_Found To END_CP Step START_CP
            With Code_Page(CODE_PAGE_COUNTER)
                For Element_Index = 1 To .count
                    If Attribute_Name.ToLower = .Attribute_Start_Value_Element(Element_Index).Attribute_Name.ToLower Then
                        ' A name-only entry sets the token but leaves New_Value unchanged, so the
                        ' full value is still written out after it.
                        If .Attribute_Start_Value_Element(Element_Index).Attribute_Start_Value = "" Then
                            Item = .Attribute_Start_Value_Element(Element_Index).Hex_Value
                            Code_Page_Found = CODE_PAGE_COUNTER
                        ElseIf Attribute_Value.ToLower.StartsWith(.Attribute_Start_Value_Element(Element_Index).Attribute_Start_Value.ToLower) Then
                            ' The prefix test ignores case, but the remaining text is cut from the
                            ' original value, so its case is kept.
                            Item = .Attribute_Start_Value_Element(Element_Index).Hex_Value
                            New_Value = Mid(Attribute_Value, .Attribute_Start_Value_Element(Element_Index).Attribute_Start_Value.Length + 1)
                            Code_Page_Found = CODE_PAGE_COUNTER
                            ' An empty remainder means the token covers the whole value, which is
                            ' the best possible match, so the search stops here.
                            If New_Value = "" Then
                                Code_Page_Found = CODE_PAGE_COUNTER
                                Exit Function
                            End If
                        End If
                    End If
                Next Element_Index
            End With
        Next CODE_PAGE_COUNTER
    End Function

    'Get the Attribute Name from the Code Page and Hex_Value
    Public Function Get_Name(ByVal Coded_Value As Byte, Optional ByVal Code_Page_Selected As Integer = 0) As String
        ' Reverse lookup from token to attribute name on one page; it returns an error text for an
        ' unknown page and an empty string when no token matches.
        Dim ITEM As Integer
        Get_Name = ""
        If Code_Page_Selected > Code_Page_Count Then
            Get_Name = "Error: Code page not found for requested attribute."
            Exit Function
        End If
        With Code_Page(Code_Page_Selected)
            For ITEM = 1 To .count
                If .Attribute_Start_Value_Element(ITEM).Hex_Value = Coded_Value Then
                    Get_Name = .Attribute_Start_Value_Element(ITEM).Attribute_Name
                    Exit For
                End If
            Next ITEM
        End With
    End Function

    ' Get the Attribute Start_Value from the Collection
    Public Function Get_Value(ByVal Coded_Value As Byte, Optional ByVal Code_Page_Selected As Integer = 0) As String
        ' Returns the value prefix carried by the token; this is an empty string both for a
        ' name-only token and when no token matches.
        Dim ITEM As Integer
        Get_Value = ""
        If Code_Page_Selected > Code_Page_Count Then
            Get_Value = "Error: Code page not found for requested attribute."
            Exit Function
        End If
        With Code_Page(Code_Page_Selected)
            For ITEM = 1 To .count
                If .Attribute_Start_Value_Element(ITEM).Hex_Value = Coded_Value Then
                    Get_Value = .Attribute_Start_Value_Element(ITEM).Attribute_Start_Value
                    Exit For
                End If
            Next ITEM
        End With
    End Function

    ''' <summary>
    ''' Page 0 starts with an empty element list, so Add and Item can be used before any other page
    ''' exists.
    ''' </summary>
    Sub New()
        Code_Page_Count = 0
        ReDim Code_Page(Code_Page_Count)
        Code_Page_Count = 0
        ReDim Preserve Code_Page(Code_Page_Count)
        Code_Page(Code_Page_Count).count = 0
        ReDim Preserve Code_Page(Code_Page_Count).Attribute_Start_Value_Element(Code_Page(Code_Page_Count).count)
    End Sub
End Class

''' <summary>
''' Three parallel arrays per entity: the full text returned by Item, the numeric reference matched
''' against, and an encoded form.
''' </summary>
Friend Class Entity_Collection_Class
    Public Entity_Full_Text() As String
    Public Entity_Text() As String
    Public Encoded_Entity() As String
    Public Count As Integer
    ''' <summary>
    ''' Each array is grown before its slot is written, so all three stay at Count + 1 elements.
    ''' </summary>
    Public Sub Add(ByVal Entity_Full_Text As String, ByVal Entity_Text As String, ByVal Encoded_Entity As String)
        Count += 1
        ReDim Preserve Me.Entity_Full_Text(Count)
        Me.Entity_Full_Text(Count) = Entity_Full_Text
        ReDim Preserve Me.Entity_Text(Count)
        Me.Entity_Text(Count) = Entity_Text
        ReDim Preserve Me.Encoded_Entity(Count)
        Me.Encoded_Entity(Count) = Encoded_Entity
    End Sub
    Public Function Item(ByVal Entity_Value As Integer) As String
        Dim Value As Integer
        For Value = 1 To Count
            ' The lookup is by numeric reference, for example 38 is matched against "&#38;" with
            ' an exact, case-sensitive comparison.
            If Entity_Text(Value).Equals("&#" + Entity_Value.ToString + ";") Then
                Return Entity_Full_Text(Value)
            End If
        Next
        ' An unknown reference comes back as its own numeric form; for example, 9999 returns
        ' "&#9999;".
        Return "&#" + Entity_Value.ToString + ";"
    End Function

    Sub New()
        Count = 0
    End Sub
End Class

''' <summary>
''' Builds the string table: String_Entry holds the strings in order, and String_Table_Reference
''' holds, at the same index, each string's encoded byte offset.
''' </summary>
Friend Class String_Table_Class
    Public String_Entry() As String
    Public String_Table_Reference() As String
    Public String_Table As String
    Public String_Table_Length As Integer
    Public Count As Integer
    Private ToolBox As New WBXMLToolbox
    Private Temp_String_List As Temp_Strings

    Private Structure Temp_String
        Dim Text As String
        Dim Temp_String_Occurances As Integer
    End Structure

    Private Structure Temp_Strings
        Dim Count As Integer
        Dim Temp_String() As Temp_String
    End Structure

    ''' <summary>
    ''' Counts one more occurrence of Entry; strings that occur only once are later dropped by
    ''' Trim_Temp_String_Table.
    ''' </summary>
    Sub Add_To_Temp_String_Table(ByVal Entry As String)
        Dim ii As Integer = 1
        Dim ICount As Integer = 1
        Dim Temp_String_Occurances As Integer

        ICount = Temp_String_List.Count
        For ii = 1 To ICount
            If Temp_String_List.Temp_String(ii).Text = Entry Then
                Temp_String_Occurances = Temp_String_List.Temp_String(ii).Temp_String_Occurances
                Temp_String_Occurances += 1
                Temp_String_List.Temp_String(ii).Temp_String_Occurances = Temp_String_Occurances
                Exit Sub
            End If
        Next
        ' When the loop finds no match it leaves ii at the old Count + 1, which is the new slot
        ' just allocated.
        Temp_String_List.Count += 1
        ReDim Preserve Temp_String_List.Temp_String(Temp_String_List.Count)
        Temp_String_List.Temp_String(ii).Text = Entry
        Temp_String_List.Temp_String(ii).Temp_String_Occurances = 1
    End Sub

    ''' <summary>
    ''' Rebuilds the temporary list with only the strings counted more than once, keeping their
    ''' order and counts; it is meant to run after all counting and before Check_If_In_String_Table.
    ''' </summary>
    Sub Trim_Temp_String_Table()
        Dim II As Integer
        Dim Temp_String_Table As Temp_Strings
        With Temp_String_Table
            .Count = 0
            ReDim .Temp_String(.Count)
        End With
        With Temp_String_List
            For II = 1 To .Count
                If .Temp_String(II).Temp_String_Occurances > 1 Then
                    Temp_String_Table.Count += 1
                    ReDim Preserve Temp_String_Table.Temp_String(Temp_String_Table.Count)
                    Temp_String_Table.Temp_String(Temp_String_Table.Count).Text = .Temp_String(II).Text
                    Temp_String_Table.Temp_String(Temp_String_Table.Count).Temp_String_Occurances = .Temp_String(II).Temp_String_Occurances
                End If
            Next
        End With
        Temp_String_List = Temp_String_Table
    End Sub

    ''' <summary>
    ''' Returns the existing reference for a string already in the table; otherwise it appends the
    ''' string and returns the offset where it begins.
    ''' </summary>
    Function Add_To_String_Table(ByVal Entry As String) As String
        Dim Index As Integer = 0
        Dim FOUND As Boolean = False
        Add_To_String_Table = ""
        With Me
            For Index = 1 To .Count
                If Entry = .String_Entry(Index) Then
                    Add_To_String_Table = .String_Table_Reference(Index)
                    Exit Function
                End If
            Next
            .Count += 1
            ReDim Preserve .String_Entry(.Count)
            ReDim Preserve .String_Table_Reference(.Count)
            .String_Entry(.Count) = Entry
            ' The offset is the table length before this entry, passed through
            ' ToolBox.Uintvar_Encode.
            .String_Table_Reference(.Count) = ToolBox.Uintvar_Encode(.String_Table_Length)
            ' The + 1 accounts for the Chr(0) terminator that Get_Table appends. For example,
            ' "abc" gets offset 0 and the length becomes 4, then "de" gets offset 4 and the length
            ' becomes 7.
            .String_Table_Length += Entry.Length + 1
            Add_To_String_Table = .String_Table_Reference(.Count)
        End With
    End Function

    ''' <summary>
    ''' Gives back either a table reference or, for a string not worth sharing, the string itself.
    ''' </summary>
    Function Check_If_In_String_Table(ByVal Entry As String) As String
        Dim Index As Integer = 0
        Dim FOUND As Boolean = False
        Dim II As Integer
        Check_If_In_String_Table = ""
        With Me
            For Index = 1 To .Count
                If Entry = .String_Entry(Index) Then
                    FOUND = True
                    Check_If_In_String_Table = .String_Table_Reference(Index)
                    Exit Function
                End If
            Next
            ' Strings left in the trimmed temporary list occurred more than once, so they get a
            ' table entry on first use.
            With Temp_String_List
                For II = 1 To .Count
                    If .Temp_String(II).Text = Entry Then
                        FOUND = True
                        Exit For
                    End If
                Next II
            End With
            If FOUND = True Then
                Check_If_In_String_Table = .Add_To_String_Table(Entry)
            Else
                ' A string seen only once is not added, and the caller receives the literal text.
                Check_If_In_String_Table = Entry
            End If
        End With
    End Function

    ''' <summary>
    ''' The table is laid out in insertion order, so each entry sits at the offset
    ''' Add_To_String_Table recorded for it.
    ''' </summary>
    Function Get_Table() As String
        Dim Index As Integer = 0

        Get_Table = ""
        With Me
            For Index = 1 To .Count
                Get_Table += .String_Entry(Index) + Chr(0)
            Next
            ' The total length is prefixed to the table; for "abc" and "de" the body is "abc",
            ' Chr(0), "de", Chr(0), which is 7 long.
            Get_Table = ToolBox.Uintvar_Encode(Get_Table.Length) + Get_Table
        End With
    End Function

    ''' <summary>
    ''' Slot 0 of each array exists but stays unused, matching the 1-based indexing used throughout.
    ''' </summary>
    Sub New()
        String_Table_Length = 0
        Count = 0
        ReDim Preserve String_Entry(Count)
        ReDim Preserve String_Table_Reference(Count)
        Temp_String_List.Count = 0
        ReDim Temp_String_List.Temp_String(0)
    End Sub
End Class
