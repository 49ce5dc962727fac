Partial Public Class WBXMLCoder

#Region "Construction and entry points"

    Public Sub New()
        Toolbox = New WBXMLToolbox
        Debugger = New WBXMLDebug("WBXMLCoder")
        DTD_Object = New DTD_Class
        String_Table = New String_Table_Class
        Clear_Tables()
        ' No document type yet, so the first document always fills the token tables.
        Current_Object_XML = CType(-1, DTD_Class.enum_XML_Type)
        ReDim Global_Encoded_ML_Array(0)
        Global_DecodedString = New StringBuilder
    End Sub

    ''' <summary>
    ''' When set, text seen more than once is written as string table references.
    ''' </summary>
    Public Property String_Table_Enabled() As Boolean
        Get
            Return Global_Use_String_Table
        End Get
        Set(ByVal value As Boolean)
            Global_Use_String_Table = value
        End Set
    End Property

    Public ReadOnly Property Error_Code() As Integer
        Get
            Return Global_Error_Code
        End Get
    End Property

    Public ReadOnly Property Error_String() As String
        Get
            Return Global_Error_String
        End Get
    End Property

    ''' <summary>
    ''' Encodes an XML page as WBXML, one character per byte. Content_Type picks the document type
    ''' when the page has no DOCTYPE, and comes back as the WBXML MIME type.
    ''' </summary>
    Public Function Encode_Page(ByVal ML_Page As String, Optional ByRef Content_Type As String = "") As String
        Dim Parser As New WBXMLParser
        Parser.ML_Page = ML_Page
        Parser.ML_Parse()
        Global_ML_Array = Parser.ML_Page_Array
        Global_ML_Count = Parser.ML_Page_Array_Count
        Global_ML_Array_Pointer = 0
        Global_Encoded_ML_Array_Count = 0
        ReDim Global_Encoded_ML_Array(0)
        String_Table = New String_Table_Class
        Global_Public_Identifier = 0
        Global_Public_Identifier_Ref = ""
        Global_Tag_Code_Page = 0
        Global_Attribute_Code_Page = 0
        Global_Error_Code = 0
        Global_Error_String = ""
        Encode_ML_Array(Content_Type)
        Return Global_EncodedString
    End Function

    ''' <summary>
    ''' Decodes a WBXML document (one character per byte) to XML text. Embedded leaves out the XML
    ''' declaration and DOCTYPE, for a document nested inside another.
    ''' </summary>
    Public Function Decode_Page(ByVal WBXML As String, Optional ByVal Content_Type As String = "", Optional ByVal Indent As Integer = 0, Optional ByVal Embedded As Boolean = False) As String
        Dim Public_Identifier_Index As Integer = -1
        Global_EncodedString = WBXML
        Global_WBXML_Pointer = 1
        Global_DecodedString = New StringBuilder
        Global_XML_Indent = Indent
        Global_Tag_Code_Page = 0
        Global_Attribute_Code_Page = 0
        Global_Error_Code = 0
        Global_Error_String = ""
        Try
            ' Header: version, public identifier (0 means a string table index follows), charset
            ' from version 1.1 on, then the string table as a length and its bytes.
            Global_XML_Version = Get_Next_Byte(Global_EncodedString)
            Global_Public_Identifier = Decode_Length_Value()
            If Global_Public_Identifier = 0 Then Public_Identifier_Index = Decode_Length_Value()
            If Global_XML_Version > 0 Then Global_Charset = Decode_Length_Value()
            Dim Table_Length As Integer = Decode_Length_Value()
            Global_Decoder_String_Table = Mid(Global_EncodedString, Global_WBXML_Pointer, Table_Length)
            Global_WBXML_Pointer += Table_Length

            If Public_Identifier_Index >= 0 Then
                Global_Public_Identifier_String = String_Table_Ref(Public_Identifier_Index)
                Global_DTD = DTD_Object.Get(Global_Public_Identifier_String)
            Else
                Global_DTD = DTD_Object.Get(Global_Public_Identifier)
            End If
            If Global_DTD.Short_Name Is Nothing AndAlso Content_Type <> "" Then Global_DTD = DTD_Object.Get4(Content_Type)
            Global_XML_Type = Global_DTD.XML_Type

            If Not (Current_Object_XML = Global_XML_Type) Then
                Clear_Tables()
                Current_Object_XML = Global_XML_Type
                Populate_Entities_Collection()
                Populate_Attribute_Start_Tokens_Collection()
                Populate_Attribute_Value_Collection()
                Populate_Tag_Token_Collection()
            End If
            Tag_Tokens.Current_Code_Page = 0

            If Not Embedded Then
                Global_DecodedString.Append("<?xml version=""1.0""?>" & vbCrLf)
                If Public_Identifier_Index >= 0 Then
                    Global_DecodedString.Append(DTD_Object.Get2(Global_Public_Identifier_String))
                Else
                    Global_DecodedString.Append(DTD_Object.Get(Global_XML_Type))
                End If
            End If

            Decode_Tags()
        Catch ex As Exception
            Global_Error_Code = 3
            Global_Error_String = "Decode_Page: " & ex.Message
        End Try
        Return Global_DecodedString.ToString
    End Function

#End Region

#Region "Helpers"

    Private Sub Clear_Tables()
        Tag_Tokens = New Tag_Collection_Class
        Attribute_Value_Tokens = New Attribute_Value_Collection_Class
        Attribute_Start_Tokens = New Attribute_Start_Value_Collection_Class
        Entities = New Entity_Collection_Class
    End Sub

    ''' <summary>
    ''' Appends one byte to the encoded array; index 0 stays the unused base slot.
    ''' </summary>
    Private Sub Add_Encoded_Byte(ByVal Value As Integer)
        Global_Encoded_ML_Array_Count += 1
        ReDim Preserve Global_Encoded_ML_Array(Global_Encoded_ML_Array_Count)
        Global_Encoded_ML_Array(Global_Encoded_ML_Array_Count) = CByte(Value)
    End Sub

    ''' <summary>
    ''' Appends each character of an already encoded string as one byte.
    ''' </summary>
    Private Sub Add_Encoded_Byte(ByVal Value As String)
        For A As Integer = 1 To Len(Value)
            Add_Encoded_Byte(Asc(Mid(Value, A, 1)))
        Next A
    End Sub

#End Region

End Class
