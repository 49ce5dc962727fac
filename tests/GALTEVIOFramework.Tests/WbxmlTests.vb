<Collection("web context")>
Public Class WbxmlTests

    <Fact>
    Public Sub WBXMLCoder_SyncMLRoundTrip()
        Dim xml As String = "<?xml version=""1.0""?><!DOCTYPE SyncML PUBLIC ""-//SYNCML//DTD SyncML 1.1//EN"" ""http://www.syncml.org/docs/syncml_represent_v11_20020213.dtd"">" &
            "<SyncML><SyncHdr><VerDTD>1.1</VerDTD><Target><LocURI>http://127.0.0.1/sync</LocURI></Target></SyncHdr>" &
            "<SyncBody><Alert><CmdID>1</CmdID><Item><Meta><Anchor><Next>42</Next></Anchor></Meta></Item></Alert><XNote>abc</XNote><Final/></SyncBody></SyncML>"
        Dim contentType As String = ""
        Dim coder As New WBXMLCoder()
        Dim wbxml As String = coder.Encode_Page(xml, contentType)
        Assert.Equal("application/vnd.syncml+wbxml", contentType)
        ' Unknown tag XNote: recorded, and written as LITERAL with its name in the string table.
        Assert.Equal(16, coder.Error_Code)
        ' Version 1.3, public id &HFD3 as mb_u_int32, charset, string table "XNote", SyncML with content.
        Assert.Equal(New Byte() {3, &H9F, &H53, 0, 6, &H58, &H4E, &H6F, &H74, &H65, 0, &H6D},
                     WBXMLToolbox.StrToByteArray(wbxml).Take(12).ToArray())

        ' Anchor/Next sit on the MetInf page (switch to page 1 and back).
        Dim decoded As String = New WBXMLCoder().Decode_Page(wbxml)
        Assert.Equal(xml, decoded.Replace(vbCrLf, "").Replace(vbTab, ""))
    End Sub

    <Fact>
    Public Sub WBXMLCoder_UnknownEmptyTagRoundTrip()
        ' An unknown self-closing tag is written as LITERAL with its name, like an unknown open tag.
        Dim xml As String = "<?xml version=""1.0""?><!DOCTYPE SyncML PUBLIC ""-//SYNCML//DTD SyncML 1.1//EN"" ""http://www.syncml.org/docs/syncml_represent_v11_20020213.dtd"">" &
            "<SyncML><SyncBody><XEmpty/><Final/></SyncBody></SyncML>"
        Dim wbxml As String = New WBXMLCoder().Encode_Page(xml)
        Assert.Equal(xml, New WBXMLCoder().Decode_Page(wbxml).Replace(vbCrLf, "").Replace(vbTab, ""))
    End Sub

    <Fact>
    Public Sub WBXMLParser_TruncatedClosingTag()
        Dim parser As New WBXMLParser With {.ML_Page = "<a><b>x</b"}
        parser.ML_Parse()
        Assert.Equal("/b", parser.ML_Page_Array(parser.ML_Page_Array_Count).ML_Value)
    End Sub
End Class
