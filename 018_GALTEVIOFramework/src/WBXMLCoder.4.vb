' Turns a parsed list of markup elements into WBXML bytes, and decodes two kinds of embedded
' opaque data back into text, as one part of the WBXMLCoder class. Encode_ML_Array drives
' encoding: it finds the DOCTYPE, lets Encode_DTD fix the document type and public identifier,
' reloads the token tables when that type changes, then calls Encode_Tags until the element list
' is used up. Encode_Tags handles one tag and then passes the following element to
' Encode_Attributes, which writes one attribute or one text run per call. They all share
' Global_ML_Array_Pointer as the read position and Global_Encoded_ML_Array as the output buffer,
' while Tag_Pointer_Stack keeps the buffer index of each open tag so its attribute and content
' bits can be set after its token is written. Errors are caught in each routine and kept in
' Global_Error_Code and Global_Error_String instead of being thrown.
Option Strict Off
Option Explicit On
Imports System.Text

Partial Public Class WBXMLCoder

    Dim Toolbox As WBXMLToolbox
    Dim Tag_Tokens As Tag_Collection_Class
    Dim Attribute_Value_Tokens As Attribute_Value_Collection_Class
    Dim Attribute_Start_Tokens As Attribute_Start_Value_Collection_Class
    Dim Entities As Entity_Collection_Class
    Dim String_Table As String_Table_Class
    ''' <summary>
    ''' Holds the buffer index of each open tag's token byte, so that
    ''' Update_Tag_Indications_Attributes and Update_Tag_Indications_Content can OR flag bits into
    ''' it later.
    ''' </summary>
    Dim Tag_Pointer_Stack As strut_Tag_Stack_Pointers
    Dim DTD_Object As DTD_Class
    ''' <summary>
    ''' The document type whose token tables are currently loaded; Encode_ML_Array rebuilds the
    ''' tables only when Global_XML_Type differs from it.
    ''' </summary>
    Dim Current_Object_XML As DTD_Class.enum_XML_Type

    Dim Global_XML_Type As DTD_Class.enum_XML_Type
    ''' <summary>
    ''' Index of the last byte written to Global_Encoded_ML_Array, as shown by Encode_Attributes
    ''' copying extra bytes to this index plus one.
    ''' </summary>
    Dim Global_Encoded_ML_Array_Count As Integer

    Dim Global_Encoded_ML_Array() As Byte			'This array stores the WBXML encoded data
    Dim Global_ML_Array() As WBXMLParser.ML_Element
    Dim Global_ML_Count As Integer
    ''' <summary>
    ''' Read position in Global_ML_Array, advanced by the encoding routines as they consume
    ''' elements.
    ''' </summary>
    Dim Global_ML_Array_Pointer As Integer

    Dim Global_XML_Indent As Integer
    ''' <summary>
    ''' Character position in Global_EncodedString while decoding; Mid uses it as a 1-based start.
    ''' </summary>
    Dim Global_WBXML_Pointer As Integer
    Dim Global_EncodedString As String
    Dim Global_DecodedString As StringBuilder

    Dim Global_XML_Version As Byte
    Dim Global_Charset As Byte
    ''' <summary>
    ''' The tag and attribute code pages currently in force, so that a SWITCH_PAGE (0x00 then the
    ''' page) is written only when a token's page differs.
    ''' </summary>
    Dim Global_Tag_Code_Page As Integer
    Dim Global_Attribute_Code_Page As Integer

    Dim Global_DTD As DTD_Class.DtdInfo
    ''' <summary>
    ''' Set by the catch blocks (4, 5, 6, 8, 9, 12) and by the unknown tag (16) and unknown
    ''' attribute (25) cases, where encoding carries on.
    ''' </summary>
    Dim Global_Error_Code As Integer
    Dim Global_Error_String As String
    Dim Global_Public_Identifier As Integer
    Dim Global_Public_Identifier_String As String							'This value may be overwritten if a string table reference has been used in the WBXML document
    ''' <summary>
    ''' String table reference written right after a public identifier of 0, when the identifier is
    ''' kept in the string table.
    ''' </summary>
    Dim Global_Public_Identifier_Ref As String


#Region "Encoding Routines"


	Private Sub Populate_Entities_Collection()
		With Entities
			' Each entry maps an entity name to its numeric reference and to its WBXML form:
			' ENTITY (0x02) followed by the code as a multi-byte integer. Codes below 128 take one
			' byte, for example 34 for &quot;.
			.Add("&quot;", "&#34;", Chr(2) & """")
			.Add("&amp;", "&#38;#38;", Chr(2) & "&&")
			.Add("&lt;", "&#38;#60;", Chr(2) & "&<")
			.Add("&apos;", "&#39;", Chr(2) & "'")
			.Add("&gt;", "&#62;", Chr(2) & ">")
			' Codes of 128 or more take two bytes: 160 is 1 × 128 + 32, so a continuation byte
			' 0x81 followed by 0x20, a space; 173 likewise gives 0x81 and 0x2D, the hyphen.
			.Add("&nbsp;", "&#160;", Chr(2) & Chr(129) & " ")
			.Add("&shy;", "&#173;", Chr(2) & Chr(129) & "-")
		End With
	End Sub

    ''' <summary>
    ''' Sets Global_DTD, Global_XML_Type and the public identifier from the DOCTYPE text; when that
    ''' text is empty it uses the content type, and when both are empty it stores a placeholder
    ''' identifier in the string table.
    ''' </summary>
    Private Sub Encode_DTD(ByVal DTD_String As String, Optional ByRef Content_Type As String = "")
        Try


            If Not DTD_String = "" Then

                Dim DTD_Pos As Integer = 0
                Dim Public_Identifier As Boolean = False 'True = Public Identifier has been successfully read

                ' DTD_Object.Get looks the DOCTYPE up; an XML_Type of Nothing means no match.
                Global_DTD = DTD_Object.Get(DTD_String)

                If Global_DTD.XML_Type <> Nothing Then 'If a valid DTD was found
                    ' A Hex_Value of 0 means there is no well-known numeric public identifier, so
                    ' the identifier text goes into the string table and its reference is written
                    ' after the 0 in the header.
                    If Global_DTD.Hex_Value = 0 Then
                        String_Table_Enabled = True
                        Global_Public_Identifier_Ref = String_Table.Add_To_String_Table(Global_DTD.Public_Identifier)
                        Global_Public_Identifier_String = DTD_String
                    End If
                    Global_XML_Type = Global_DTD.XML_Type
                    Global_Public_Identifier = Global_DTD.Hex_Value
                Else 'An unknown DTD was encountered. Do the best we can

                    ' For an unrecognised DOCTYPE the public identifier is taken as the text
                    ' between the first two double quotes, so PUBLIC "-//A//B" yields -//A//B.
                    Dim pos1 As Integer = InStr(DTD_String, """")
                    Dim pos2 As Integer = InStr(pos1 + 1, DTD_String, """")

                    Dim DTD_PublicID As String = ""
                    If pos1 > 0 And pos2 > 0 Then
                        DTD_PublicID = Mid(DTD_String, pos1 + 1, pos2 - pos1 - 1)
                        String_Table_Enabled = True
                        Global_Public_Identifier_Ref = String_Table.Add_To_String_Table(DTD_PublicID)
                        Global_Public_Identifier_String = DTD_PublicID
                    Else
                        ' With no quoted text the public identifier is 1, the WBXML code for an
                        ' unknown or missing identifier.
                        DTD_PublicID = "Unknown DTD"
                        Global_XML_Type = DTD_Class.enum_XML_Type.Unknown_DTD
                        Global_Public_Identifier = 1
                    End If

                End If
            ElseIf Not Content_Type = "" Then
                Dim DTD_Pos As Integer = 0
                Dim Public_Identifier As Boolean = False 'True = Public Identifier has been successfully read

                ' No DOCTYPE line was found, so the document type comes from the content type
                ' alone.
                Global_DTD = DTD_Object.Get3(Content_Type)
                Global_XML_Type = Global_DTD.XML_Type
                Global_Public_Identifier = Global_DTD.Hex_Value

                If Global_DTD.Hex_Value = 0 Then
                    String_Table_Enabled = True
                    Global_Public_Identifier_Ref = String_Table.Add_To_String_Table(Global_DTD.Public_Identifier)
                    Global_Public_Identifier_String = DTD_String
                End If
            Else 'No DTD was found

                ' Neither a DOCTYPE nor a content type is available, so a fixed placeholder text
                ' becomes the public identifier through the string table.
                String_Table_Enabled = True
                Global_Public_Identifier_Ref = String_Table.Add_To_String_Table("Unknown DTD.")
                Global_Public_Identifier_String = DTD_String
            End If


            If Global_XML_Type = DTD_Class.enum_XML_Type.Inline_DTD Then
            ElseIf Global_XML_Type = DTD_Class.enum_XML_Type.Unknown_DTD Then
                ' Only an Unknown_DTD is remapped here. The first two content types match as
                ' case-sensitive substrings, the last two only as exact strings, and any other
                ' content type leaves Unknown_DTD in place.
                If InStr(Content_Type, "application/x-wap-prov.browser-settings", CompareMethod.Binary) > 0 _
                Or InStr(Content_Type, "application/x-wap-prov.browser-bookmarks", CompareMethod.Binary) > 0 Then
                    Global_XML_Type = DTD_Class.enum_XML_Type.PROV_Nokia_SE
                ElseIf Content_Type = "application/x-prov.syncset+wbxml" Then
                    Global_XML_Type = DTD_Class.enum_XML_Type.SyncML_Nokia_SE
                ElseIf Content_Type = "application/x-vnd.wv.csp-prov.ota+xml" Then
                    Global_XML_Type = DTD_Class.enum_XML_Type.WV_CSP_1_0
                Else

                End If

            End If
        Catch ex As Exception
            Me.Global_Error_Code = 4
            Me.Global_Error_String = "Encode_DTD: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the whole Global_ML_Array into Global_EncodedString and returns the WBXML MIME type
    ''' of the detected document through Content_Type.
    ''' </summary>
    Private Sub Encode_ML_Array(Optional ByRef Content_Type As String = "")
        Dim DTD_Found As Boolean = False
        Try
            ' Empties the stack and pushes a base entry pointing at buffer position 0, so the
            ' first top-level tag's Update_Tag_Indications_Content call has a target; that
            ' position is dropped from the output by Mid(..., 2) below.
            Tag_Pointer_Stack.Count = -1
            Tag_Pointer_Stack.Add(0, "", 0)

            ' WBXML version 1.3.
            Global_XML_Version = &H3

            ' The search starts at index 1 and ignores case; the pointer is left on the DOCTYPE
            ' line so encoding can begin after it.
            For Line_Index As Integer = 1 To Global_ML_Array.Length - 1 'Search for a DOCTYPE
                If Global_ML_Array(Line_Index).ML_Value.ToUpper.Contains("DOCTYPE") Then 'Found the DOCTYPE record
                    DTD_Found = True
                    Global_ML_Array_Pointer = Line_Index
                    Exit For
                End If
            Next

            If DTD_Found = True Then 'Try to identify the XML from the DTD and extract the public identifier
                Dim DTD_String As String = Me.Global_ML_Array(Global_ML_Array_Pointer).ML_Value
                Encode_DTD(DTD_String, Content_Type)
            Else 'Build the coded based on the object content info
                Encode_DTD("", Content_Type)
            End If

            ' The token tables are cached per document type, so an instance that encodes several
            ' documents of the same type keeps its tables.
            If Not (Me.Current_Object_XML = Me.Global_XML_Type) Then
                Me.Clear_Tables()
                Me.Current_Object_XML = Me.Global_XML_Type
                Me.Populate_Entities_Collection()
                Me.Populate_Attribute_Start_Tokens_Collection()
                Me.Populate_Attribute_Value_Collection()
                Me.Populate_Tag_Token_Collection()
            End If

            ' Moves past the DOCTYPE line; if none was found, the pointer keeps the value it had
            ' on entry.
            Global_ML_Array_Pointer += 1
            String_Table_First_Pass()

            ' Each Encode_Tags call consumes at least the current tag, or one attribute or text
            ' element, through its call to Encode_Attributes.
            While Global_ML_Array_Pointer <= Global_ML_Count
                Encode_Tags()
            End While

            Content_Type = Me.Global_DTD.Mime_Type_WBXML
            ' The header is assembled in WBXML order: version, public identifier as a multi-byte
            ' integer, the optional string table reference, charset, string table, and then the
            ' body.
            Global_EncodedString = Chr(Global_XML_Version)
            Global_EncodedString &= Toolbox.Uintvar_Encode(Global_Public_Identifier)

            If Not (Global_Public_Identifier_Ref = "") Then Global_EncodedString &= Global_Public_Identifier_Ref

            ' Global_XML_Version was set to 3 above, so the charset byte is always written here.
            If Global_XML_Version > 0 Then
                Global_EncodedString &= Chr(Global_Charset)
            End If

            Global_EncodedString &= String_Table.Get_Table()
            ' Mid(..., 2) drops the character for buffer position 0, which only serves as the
            ' target of the base stack entry.
            Global_EncodedString &= Mid(WBXMLToolbox.ByteArrayToStr(Me.Global_Encoded_ML_Array, -1), 2)
        Catch ex As Exception
            Me.Global_Error_Code = 5
            Me.Global_Error_String = "Encode_ML_Array: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the element at the pointer if it is a tag, advances past it, and then always calls
    ''' Encode_Attributes for whatever element follows.
    ''' </summary>
    Private Sub Encode_Tags()
        Dim Code_Page As Byte

        Try
            Dim Hex As Byte
            If Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.Tag Then
                ' An element with no leading or trailing slash is an opening tag that may have
                ' attributes or content.
                If Not (Left(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1) = "/") And
                   Not (Right(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1) = "/") Then
                    'Opening tag - No Content
                    'Update the previous tag's attribute
                    Update_Tag_Indications_Content()
                    ' Item returns the tag token and sets Code_Page; 255 means the name is not in
                    ' the table.
                    Hex = Tag_Tokens.Item(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, Code_Page)

                    If Hex = 255 Then
                        Hex = 0
                        Global_Error_Code = 16
                        Global_Error_String = "Encode_Tags. Encountered an unknown tag: " & Global_ML_Array(Global_ML_Array_Pointer).ML_Value

                        Select Case Me.Global_XML_Type
                            Case DTD_Class.enum_XML_Type.SyncML_1_0, DTD_Class.enum_XML_Type.SyncML_1_1, DTD_Class.enum_XML_Type.SyncML_1_2
                                ' In SyncML an unknown DevInf tag starts a DevInf document, which
                                ' is encoded separately as opaque data. That routine moves the
                                ' pointer itself, so this returns before the usual increment.
                                If Global_ML_Array(Global_ML_Array_Pointer).ML_Value.ToLower.Equals("devinf") Then 'We need to embed the DevInf as a GlobalObj attribute
                                    Encode_Embedded_DevInf()
                                    Exit Sub
                                Else
                                    ' Token 4 is LITERAL: the tag name is written as a string
                                    ' table reference instead.
                                    Hex = 4
                                End If
                            Case Else
                                Hex = 4
                        End Select
                    End If

                    If Not Code_Page = Global_Tag_Code_Page Then
                        Add_Encoded_Byte(0)
                        Add_Encoded_Byte(Code_Page)
                        Global_Tag_Code_Page = Code_Page
                    End If
                    Me.Add_Encoded_Byte(Hex)
                    ' Pushed after the token byte is written, so the stored index points at the
                    ' token byte itself and not at the literal's reference.
                    Tag_Pointer_Stack.Add(Global_Encoded_ML_Array_Count, Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 0)
                    If Hex = 4 Then
                        Add_Encoded_Byte(Me.String_Table.Add_To_String_Table(Global_ML_Array(Global_ML_Array_Pointer).ML_Value))
                    End If

                ElseIf Left(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1) = "/" And Not Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "/" Then
                    'Closing tag
                    'Update the previous tag's attribute
                    Update_Tag_Indications_Content()
                    Tag_Pointer_Stack.PopOne()
                    Add_Encoded_Byte(&H1)
                ElseIf Right(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1) = "/" And Not Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "/" Then
                    'Opening Tag with no content
                    'Update the previous tag's attribute
                    Update_Tag_Indications_Content()

                    ' A trailing slash means a self-closing tag, so the slash is stripped for the
                    ' lookup. The tag is not pushed, so it never gets the content bit and needs no
                    ' END.
                    Hex = Tag_Tokens.Item(Mid(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1, Global_ML_Array(Global_ML_Array_Pointer).ML_Value.Length - 1), Code_Page)
                    If Hex = 255 Then Hex = 4

                    'You don't update the attributes if there are no contents

                    If Not Code_Page = Global_Tag_Code_Page Then
                        Me.Add_Encoded_Byte(0)
                        Me.Add_Encoded_Byte(Code_Page)
                        Me.Global_Tag_Code_Page = Code_Page
                    End If
                    Me.Add_Encoded_Byte(Hex)
                    If Hex = 4 Then
                        Add_Encoded_Byte(Me.String_Table.Add_To_String_Table(Mid(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 1, Global_ML_Array(Global_ML_Array_Pointer).ML_Value.Length - 1)))
                    End If

                Else
                    'Error with tag
                    'Pop the tag from the stack
                    Tag_Pointer_Stack.PopOne()
                    Me.Add_Encoded_Byte(&H1) 'End of Element
                End If
				Me.Global_ML_Array_Pointer += 1
            End If

            Encode_Attributes()


        Catch ex As Exception
            Me.Global_Error_Code = 6
            Me.Global_Error_String = "Encode_Tags: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the DevInf element and everything up to its closing tag as a separate WBXML document
    ''' with its own string table, and writes it here as an OPAQUE block.
    ''' </summary>
    Private Sub Encode_Embedded_DevInf()
        Dim Enc As WBXMLCoder = New WBXMLCoder
        Dim End_Pointer As Integer = Global_ML_Array_Pointer
        Dim Num_Lines As Integer = 0

        'Find the end of the DevInf tag
        For End_Pointer = Global_ML_Array_Pointer To Global_ML_Array.Length - 1
            ' If no closing devinf element is found, End_Pointer ends at the array length and the
            ' copy runs to the last element.
            If Global_ML_Array(End_Pointer).ML_Value.ToLower.Equals("/devinf") Then Exit For
        Next

        ' The DevInf elements go into indices 3 onward, after the two header entries. For example,
        ' elements 10 to 14 are five lines, Num_Lines is 14 - 10 + 3 = 7, and indices 3 to 7
        ' receive them.
        Num_Lines = End_Pointer - Global_ML_Array_Pointer + 3

        'Create the ML array for the coder
        'The coder is expecting two CDATA elements which represent the xml and DTD lines, so we just create some dummy elements (which will be overwritten anyway)
        ReDim Enc.Global_ML_Array(Num_Lines)

        Enc.Global_ML_Array(1).ML_Element_Type = WBXMLParser.ML_Element_Type.CDATA
        Enc.Global_ML_Array(2).ML_Element_Type = WBXMLParser.ML_Element_Type.CDATA

        Dim SyncML_Version As String = "1.0"

        ' Picks the DevInf DTD version that matches the enclosing SyncML version, so the inner
        ' coder's Encode_DTD recognises the document.
        Select Case Me.Global_XML_Type
            Case DTD_Class.enum_XML_Type.SyncML_1_0
                SyncML_Version = "1.0"
            Case DTD_Class.enum_XML_Type.SyncML_1_1
                SyncML_Version = "1.1"
            Case DTD_Class.enum_XML_Type.SyncML_1_2
                SyncML_Version = "1.2"
        End Select

        Enc.Global_ML_Array(1).ML_Value = "<?xml version=""1.0""?>"
        Enc.Global_ML_Array(2).ML_Value = "<!DOCTYPE DevInf PUBLIC ""-//SYNCML//DTD DevInf " & SyncML_Version & "//EN"" ""http://www.syncml.org/docs/syncml_represent_v11_20020213.dtd"">"

        For I As Integer = 3 To Num_Lines
            Enc.Global_ML_Array(I) = Me.Global_ML_Array(Me.Global_ML_Array_Pointer + I - 3)
        Next

        'Encode the DevInf
        Enc.Global_ML_Array_Pointer = 1 'Starting line number
        Enc.Global_ML_Count = Num_Lines 'Length of the array

        Enc.Encode_ML_Array()

        ' OPAQUE (0xC3), then the inner document's length as a multi-byte integer, then the inner
        ' document itself.
        Me.Add_Encoded_Byte(Chr(&HC3) & Toolbox.Uintvar_Encode(Enc.Global_EncodedString.Length) & Enc.Global_EncodedString)

        ' Resumes the outer encoding after the closing devinf element.
        Me.Global_ML_Array_Pointer = End_Pointer + 1
    End Sub

    ''' <summary>
    ''' Handles one element per call: a single name/value attribute pair, a CDATA element that is
    ''' skipped, or a text run. Encode_ML_Array's loop brings each further attribute back here
    ''' through Encode_Tags.
    ''' </summary>
    Private Sub Encode_Attributes()
        'This is called from Encode_Tags
        Dim Bytes() As Byte = Nothing
        Dim Code_Page As Byte = 0

        Try
            If Me.Global_ML_Array_Pointer > Me.Global_ML_Array.Length - 1 Then Exit Sub
            If Me.Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.Attribute_Name Then
                ' Sets the attribute bit (0x80) on the token of the tag on top of the stack.
                Update_Tag_Indications_Attributes()

                Dim Value As String = ""
                Dim Orig_Code_Page As Integer = Global_Attribute_Code_Page
                Dim Hex As Byte = 0

                If Global_ML_Array(Global_ML_Array_Pointer + 1).ML_Element_Type = WBXMLParser.ML_Element_Type.Attribute_Value Then

                    ' The attribute start token can cover a prefix of the value as well; Value
                    ' receives the part it leaves over, and Orig_Code_Page receives the token's
                    ' attribute code page.
                    Hex = Attribute_Start_Tokens.Item(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, Global_ML_Array(Global_ML_Array_Pointer + 1).ML_Value, Value, Orig_Code_Page)
                    If Hex = 255 Then Hex = 4

                    'Add Charset switch code and charset code if required
                    If Not Orig_Code_Page = Me.Global_Attribute_Code_Page Then
                        Me.Global_Attribute_Code_Page = Orig_Code_Page
                        Me.Add_Encoded_Byte(0)
                        Me.Add_Encoded_Byte(Me.Global_Attribute_Code_Page)
                    End If

					Me.Add_Encoded_Byte(Hex)
                    ' A literal attribute start is followed by the attribute name's string table
                    ' reference.
                    If Hex = 4 Then Me.Add_Encoded_Byte(String_Table.Add_To_String_Table(Global_ML_Array(Global_ML_Array_Pointer).ML_Value))

                    ' Remembers the last written index so that Bytes, if set below, is appended
                    ' straight after it.
                    Dim Array_Pointer As Integer = Me.Global_Encoded_ML_Array_Count

                    If Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "created" Or Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "si-expires" Or Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "timestamp" Then
                        ' Date attributes are written as OPAQUE with a single length byte.
                        ' Array_Pointer is moved past that length byte so the date bytes land
                        ' after it.
                        Encode_DateTime(Global_ML_Array(Global_ML_Array_Pointer + 1).ML_Value, Bytes)
                        Add_Encoded_Byte(&HC3) : Add_Encoded_Byte(Bytes.Length)
                        Array_Pointer = Me.Global_Encoded_ML_Array_Count
                    Else
                        'An attribute value can also include substitutions in the form of $(xxx) where is the first three letters of the substitution string
                        Dim Dollar_Start As Integer = InStr(Value, "$(")

                        Dim Dollar_End As Integer = 0

                        If Dollar_Start > 0 Then
                            Dollar_End = InStr(Dollar_Start, Value, ")")

                            If Dollar_End > 0 Then
                                Dim Part_1 As String = ""
                                Dim Part_2 As String = ""
                                Dim Part_3 As String = ""

                                Dim Sub_String As String = ""

                                ' Splits the value around the first $(...) span. For
                                ' "abc$(nam)def", Dollar_Start is 4 and Dollar_End is 9, giving
                                ' "abc", "$(nam)" and "def". The outer parts are written at once
                                ' and Bytes is cleared, so they are not appended a second time
                                ' below.
                                If Dollar_Start > 1 Then
                                    Part_1 = Mid(Value, 1, Dollar_Start - 1)
                                    Encode_Attribute_Value_Remainder(Part_1, Bytes)
                                    For Index As Integer = 0 To Bytes.Length - 1
                                        Add_Encoded_Byte(Bytes(Index))
                                    Next
                                    Bytes = Nothing
                                End If

                                Part_2 = Mid(Value, Dollar_Start, Dollar_End - Dollar_Start + 1)
                                Encode_Variables(Part_2, Sub_String)
                                Add_String(Sub_String)


                                If Dollar_End < Value.Length Then
                                    'Create part 3
                                    Part_3 = Mid(Value, Dollar_End + 1)
                                    Encode_Attribute_Value_Remainder(Part_3, Bytes)
                                    For Index As Integer = 0 To Bytes.Length - 1
                                        Add_Encoded_Byte(Bytes(Index))
                                    Next
                                    Bytes = Nothing
                                End If

                            End If
                        Else
                            Encode_Attribute_Value_Remainder(Value, Bytes)
                        End If
                    End If

                    If Not (Bytes Is Nothing) Then

                        ' Grows the buffer to the new last index and copies the bytes into the
                        ' slots after Array_Pointer.
                        Me.Global_Encoded_ML_Array_Count += Bytes.Length
                        ReDim Preserve Me.Global_Encoded_ML_Array(Me.Global_Encoded_ML_Array_Count)
                        Bytes.CopyTo(Me.Global_Encoded_ML_Array, Array_Pointer + 1)
                    End If

                    ' Steps past the value here; the increment below steps past the name. When the
                    ' value is missing, only the name is skipped.
                    Global_ML_Array_Pointer += 1
                Else
                    Me.Global_Error_Code = 25
                    Me.Global_Error_String = "Encode_Attributes. Cannot encode unknown attribute: " & Global_ML_Array(Global_ML_Array_Pointer).ML_Value
                End If
				Global_ML_Array_Pointer += 1
                'See if the end of the Attribute list has been reached
                If Not (Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.Attribute_Name) Then
                    If Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.Tag Then
                        If Global_ML_Array(Global_ML_Array_Pointer).ML_Value = "/" Then 'In the array a lone / represents a /> that was translated in the Parse routine
                            Exit Sub
                        Else
                            Add_Encoded_Byte(&H1) 'Written as an XML end tag
                        End If
                    Else
                        Add_Encoded_Byte(&H1) 'Written as an XML end tag
                    End If
                End If
            ElseIf Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.CDATA Then
                'The next array element is a Tag so don't do anything
				Global_ML_Array_Pointer += 1
            ElseIf Global_ML_Array(Global_ML_Array_Pointer).ML_Element_Type = WBXMLParser.ML_Element_Type.Display_Text Then
                'Exit out of the current tag so it can handle an Opaque Attribute
                Update_Tag_Indications_Content()

                Select Case Global_XML_Type
                    Case DTD_Class.enum_XML_Type.WV_CSP_1_1, DTD_Class.enum_XML_Type.WV_CSP_1_2, DTD_Class.enum_XML_Type.WV_CSP_1_3
                        'Check if opaque data is actually a value
                        Code_Page = Attribute_Value_Tokens.Get(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, 0)
                        If Code_Page > 0 Then
                            Add_String(Chr(128) & Chr(Code_Page))
                            Global_ML_Array_Pointer += 1
                        Else
                            Dim Sub_String As String = ""
                            Encode_Variables(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, Sub_String)
                            Add_String(Sub_String)
                            Global_ML_Array_Pointer += 1
                        End If
                    Case DTD_Class.enum_XML_Type.SyncML_1_0, DTD_Class.enum_XML_Type.SyncML_1_1, DTD_Class.enum_XML_Type.SyncML_1_2
                        ' Only text under tag code page 0 becomes opaque data; text inside DevInf,
                        ' on other pages, is encoded as ordinary text.
                        If Me.Global_Tag_Code_Page = 0 Then 'This is required so that the Devinf tags don't trigger the code below
                            Encode_Opaque_Data_String(Global_ML_Array(Global_ML_Array_Pointer).ML_Value)
                            Global_ML_Array_Pointer += 1
                        Else
                            Dim Sub_String As String = ""
                            Encode_Variables(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, Sub_String)
                            Add_String(Sub_String)
                            Global_ML_Array_Pointer += 1
                        End If
                    Case Else
                        Dim Sub_String As String = ""
                        Encode_Variables(Global_ML_Array(Global_ML_Array_Pointer).ML_Value, Sub_String)
                        Add_String(Sub_String)
                        Global_ML_Array_Pointer += 1
                End Select

            End If

        Catch ex As Exception
            Me.Global_Error_Code = 8
            Me.Global_Error_String = "Encode_Attributes: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' STR_I (0x03), the characters, then a null terminator.
    ''' </summary>
    Private Sub Add_Inline_String(ByVal Str As String)
        Dim A As Integer
        If Str = "" Then Exit Sub
        Str = Chr(&H3) & Str & vbNullChar
        For A = 1 To Str.Length
            Add_Encoded_Byte(Asc(Mid(Str, A, 1)))
        Next A
    End Sub


    ''' <summary>
    ''' OPAQUE (0xC3), then the length as a single character, then the text.
    ''' </summary>
    Private Sub Encode_Opaque_Data_String(ByVal Str As String)
        Dim A As Integer
        If Str = "" Then Exit Sub
        Str = Chr(&HC3) & Chr(Str.Length) & Str
        For A = 1 To Str.Length
            Add_Encoded_Byte(Asc(Mid(Str, A, 1)))
        Next A
	End Sub

    ''' <summary>
    ''' Writes each character as one byte, using its Asc code.
    ''' </summary>
    Private Sub Add_String(ByVal Str As String)
        Dim A As Integer
        If Str = "" Then Exit Sub
        For A = 1 To Str.Length
            Add_Encoded_Byte(Asc(Mid(Str, A, 1)))
        Next A
    End Sub

    ''' <summary>
    ''' Encodes an attribute value as a mix of attribute value tokens and text, recursing on the
    ''' text before and after the first token it finds.
    ''' </summary>
    Private Sub Encode_Attribute_Value_Remainder(ByVal Attribute_Value As String, ByRef Encoded_array() As Byte)
        If Attribute_Value = "" Then Exit Sub
        Dim Bytes1(0) As Byte
        Dim Bytes2(0) As Byte
        Dim Bytes3(0) As Byte
        Dim String_1 As String = ""
        Dim String_2 As String = ""
        Dim Pos As Integer = 0
        Dim Pointer As Integer
        Dim Length As Integer = 0
        Dim Match_Found As Boolean = False
        Dim String_2_Length As Integer = 0
        Dim Create_String_1 As Boolean = False
        Dim Create_String_2 As Boolean = False

        ' Only the current attribute page is searched. A page with no value tokens has none to match.
        For Pointer = 1 To If(Me.Global_Attribute_Code_Page > Me.Attribute_Value_Tokens.Code_Page_Count, 0, Me.Attribute_Value_Tokens.Code_Page(Me.Global_Attribute_Code_Page).Count)
            If Attribute_Value = "" Then Exit Sub
            'Find longest instance of a known attribute

            Pos = InStr(Attribute_Value, Attribute_Value_Tokens.Code_Page(Me.Global_Attribute_Code_Page).Attribute_Value_List(Pointer).Value, CompareMethod.Text)

            If Pos > 0 Then 'We have a match
                Match_Found = True
                String_2_Length = Attribute_Value_Tokens.Code_Page(Me.Global_Attribute_Code_Page).Attribute_Value_List(Pointer).Value.Length

                ' The text before the match is encoded recursively into Bytes1 and the text after
                ' it into Bytes3. For "ab.comcd" with a ".com" token, Pos is 3, String_1 is "ab"
                ' and String_2 is "cd".
                If Pos > 1 Then
                    Create_String_1 = True
                    String_1 = Left(Attribute_Value, Pos - 1)
                    Encode_Attribute_Value_Remainder(String_1, Bytes1)
                End If

                If Pos + String_2_Length - 1 < Attribute_Value.Length Then
                    Create_String_2 = True
                    String_2 = Mid(Attribute_Value, Pos + String_2_Length)
                    Encode_Attribute_Value_Remainder(String_2, Bytes3)
                End If

                ' The result is laid out as prefix bytes, then the token byte at index Length,
                ' then the suffix bytes from Length + 1. Without a prefix the token sits at index
                ' 0.
                If Create_String_1 Then
                    Length = Bytes1.Length - 1
                    ReDim Encoded_array(Length)
                    Bytes1.CopyTo(Encoded_array, 0)
                    ReDim Preserve Encoded_array(Encoded_array.Length)
                    Encoded_array(Encoded_array.Length - 1) = Attribute_Value_Tokens.Code_Page(Me.Global_Attribute_Code_Page).Attribute_Value_List(Pointer).Hex_Value
                    Length = Bytes1.Length
                Else
                    ReDim Preserve Encoded_array(0)
                    Encoded_array(0) = Attribute_Value_Tokens.Code_Page(Me.Global_Attribute_Code_Page).Attribute_Value_List(Pointer).Hex_Value
                    Length = 0
                End If

                If Create_String_2 Then
                    ReDim Preserve Encoded_array(Bytes3.Length - 1 + Encoded_array.Length)
                    Bytes3.CopyTo(Encoded_array, Length + 1)
                End If
                Exit For
            End If
        Next

        ' With no token match, any substitutions are expanded first and the text becomes the byte
        ' array.
        If Match_Found = False Then 'encode the whole string as UTF-8
            If Not (Attribute_Value = "") Then
                Dim Value As String = ""
                Encode_Variables(Attribute_Value, Value)
                WBXMLToolbox.StrToByteArray(Value, Encoded_array)
            End If
        End If
    End Sub

    Private Sub Update_Tag_Indications_Attributes()
        Dim Array_Index As Integer = Me.Tag_Pointer_Stack.Current
        ' OR keeps this idempotent, so several attributes on the same tag leave just the single
        ' 0x80 bit set.
        Me.Global_Encoded_ML_Array(Array_Index) = Me.Global_Encoded_ML_Array(Array_Index) Or &H80
    End Sub

    Private Sub Update_Tag_Indications_Content()
        Dim Array_Index As Integer = Me.Tag_Pointer_Stack.Current
        ' Sets the content bit (0x40) on the tag on top of the stack; repeated children leave it
        ' set once.
        Me.Global_Encoded_ML_Array(Array_Index) = Me.Global_Encoded_ML_Array(Array_Index) Or &H40
    End Sub

#End Region
#Region "Decoding Routines"

	''' <summary>
	''' Reads a length byte and that many packed-decimal bytes, then appends an ISO-style UTC
	''' timestamp to the decoded text.
	''' </summary>
	Private Sub Decode_Opaque_DateTime()
		Try
			Dim Length As Byte
			Dim B As Integer
			Dim Bytes As Byte
			Dim DateTime_String As String = ""

			Length = Get_Next_Byte(Me.Global_EncodedString)

			For B = 1 To Length
				Bytes = Get_Next_Byte(Me.Global_EncodedString)
				' Each byte holds two decimal digits, high nibble first, so 0x12 0x34 gives
				' "1234".
				DateTime_String &= ((Bytes And &HF0) >> 4)
				DateTime_String &= (Bytes And &HF)
			Next B

			' Missing digits are padded with zeros to the 14-digit YYYYMMDDhhmmss layout, so
			' "1234" becomes 1234-00-00T00:00:00Z.
			DateTime_String = DateTime_String.PadRight(14, "0"c)
			Me.Global_DecodedString.Append(Mid(DateTime_String, 1, 4) & "-" & Mid(DateTime_String, 5, 2) & "-" & Mid(DateTime_String, 7, 2) & "T")
			Me.Global_DecodedString.Append(Mid(DateTime_String, 9, 2) & ":" & Mid(DateTime_String, 11, 2) & ":" & Mid(DateTime_String, 13, 2) & "Z")

		Catch ex As Exception
			Me.Global_Error_Code = 9
			Me.Global_Error_String = "Decode_Opaque_DateTime: " & ex.Message
		End Try
	End Sub

	Private Sub Decode_Embedded_DevInf()
		Try
			Dim Length As Integer
			Dim DevInf As String = ""
			Dim Dec As WBXMLCoder

			' The length prefix is read first; the following Length characters are the inner WBXML
			' document, and the pointer is moved past them.
			Length = Decode_Length_Value()

			DevInf = Mid(Global_EncodedString, Global_WBXML_Pointer, Length)
			Global_WBXML_Pointer += Length

			Dec = New WBXMLCoder
			' A separate coder decodes the inner document, so its string table and code pages do
			' not affect this decoder's state.
			DevInf = Dec.Decode_Page(DevInf, "", Global_XML_Indent, True)

			'Replace the DTD with the DevInf namespace
			DevInf = DevInf.Replace("<DevInf>", "<DevInf xmlns=""syncml:devinf"">")

			Global_DecodedString.Append(DevInf)
		Catch ex As Exception
			Me.Global_Error_Code = 12
			Me.Global_Error_String = "Decode_Embedded_DevInf: " & ex.Message
		End Try

	End Sub

#End Region

End Class
